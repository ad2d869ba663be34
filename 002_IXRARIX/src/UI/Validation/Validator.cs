using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace IXRARIX.UI.Validation
{
    /// <summary>
    /// The headless validation run. Started as "program -validate path" (or "/validate"), where path is a
    /// validation script or a folder of them (default: the current folder). Each script runs against the
    /// project file of the same name with one of the program's extensions; the project is opened first,
    /// then each line runs the action it names. The passes and failures go to the console and to a report
    /// file beside the scripts, and the process ends with exit code 0 when every check passed, 1 otherwise.
    /// </summary>
    /// <remarks>
    /// Script lines: the action's name, then its tokens, split at white space; double quotes keep a token
    /// with spaces whole. Blank lines and lines starting with // or # are skipped. A token naming a
    /// variable an earlier line stored is replaced by the stored value.
    /// </remarks>
    public class Validator
    {
        /// <summary>
        /// The extension of validation scripts.
        /// </summary>
        public const string ScriptExtension = ".txt";

        private static readonly string[] sFlags = { "-validate", "/validate" };

        private static readonly Regex sToken = new Regex("\"([^\"]*)\"|(\\S+)");

        // Actions by name, without regard to case.
        private readonly Dictionary<string, ActionCommand> mActions = new Dictionary<string, ActionCommand>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, double> mVariables = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        // The script or folder to run, from the command line.
        private string mPath;

        /// <summary>
        /// The validator of the program.
        /// </summary>
        public static Validator Process { get; } = new Validator();

        /// <summary>
        /// Checks that passed in the last run.
        /// </summary>
        public int Passed { get; private set; }

        /// <summary>
        /// Checks that failed in the last run, including scripts whose project would not open.
        /// </summary>
        public int Failed { get; private set; }

        #region Setup

        /// <summary>
        /// True when the command line asks for validation; the argument after the flag is kept as the
        /// script or folder to run.
        /// </summary>
        public bool WantValidationMode(string[] args)
        {
            var index = Array.FindIndex(args, a => sFlags.Contains(a, StringComparer.OrdinalIgnoreCase));
            if (index < 0)
            {
                return false;
            }
            mPath = Path.GetFullPath(index + 1 < args.Length ? args[index + 1] : Directory.GetCurrentDirectory());
            return true;
        }

        public void AddAction(ActionCommand action)
        {
            mActions[action.Name] = action;
        }

        /// <summary>
        /// A variable name is a letter followed by letters, digits or underscores.
        /// </summary>
        public bool IsVariableNameInvalid(string name)
        {
            return string.IsNullOrEmpty(name) || !char.IsLetter(name[0]) || !name.All(c => char.IsLetterOrDigit(c) || c == '_');
        }

        /// <summary>
        /// Keeps a value for the later lines of the script.
        /// </summary>
        public void StoreVariable(string name, double value)
        {
            mVariables[name] = value;
        }

        #endregion

        #region Run

        /// <summary>
        /// Runs the validation, writes its report and ends the process.
        /// </summary>
        /// <param name="openAction">Opens a project file; null when it opened, otherwise why not.</param>
        /// <param name="extensions">The extensions of the program's project files.</param>
        public void RunValidation(string productName, Func<string, string> openAction, IEnumerable<string> extensions)
        {
            var report = new StringWriter();
            report.WriteLine($"{productName} validation of {mPath}");
            // The run goes on a pool thread: the calling thread's dispatcher is not running, so work
            // the actions wait for must not be queued to it.
            Task.Run(() => RunAsync(openAction, extensions, report)).GetAwaiter().GetResult();
            var text = report.ToString();
            Console.Write(text);
            var folder = Directory.Exists(mPath) ? mPath : Path.GetDirectoryName(mPath);
            File.WriteAllText(Path.Combine(folder, productName + "Validation.log"), text);
            Environment.Exit(Failed == 0 ? 0 : 1);
        }

        /// <summary>
        /// Runs every script of the path given on the command line and reports each check.
        /// </summary>
        public async Task RunAsync(Func<string, string> openAction, IEnumerable<string> extensions, TextWriter report)
        {
            Passed = 0;
            Failed = 0;
            var scripts = Directory.Exists(mPath) ? Directory.GetFiles(mPath, "*" + ScriptExtension).OrderBy(f => f, StringComparer.OrdinalIgnoreCase).ToArray()
                        : File.Exists(mPath) ? new[] { mPath } : new string[0];
            if (scripts.Length == 0)
            {
                Record(report, mPath, "No validation scripts found.");
            }
            foreach (var script in scripts)
            {
                await RunScriptAsync(script, openAction, extensions.ToList(), report);
            }
            report.WriteLine($"Passed: {Passed}, Failed: {Failed}");
        }

        private async Task RunScriptAsync(string script, Func<string, string> openAction, List<string> extensions, TextWriter report)
        {
            report.WriteLine("Script " + script);
            mVariables.Clear();
            var project = extensions.Select(e => Path.ChangeExtension(script, e)).FirstOrDefault(File.Exists);
            var opened = project == null ? $"No project file {Path.ChangeExtension(script, string.Join("|", extensions))}." : openAction(project);
            if (opened != null)
            {
                // The lines cannot run without their project.
                Record(report, "open", opened);
                return;
            }
            var lines = File.ReadAllLines(script);
            for (var i = 0; i < lines.Length; i++)
            {
                var line = lines[i].Trim();
                if (line.Length == 0 || line.StartsWith("//") || line.StartsWith("#"))
                {
                    continue;
                }
                Record(report, $"line {i + 1}: {line}", await RunLineAsync(sToken.Matches(line).Select(m => m.Groups[m.Groups[1].Success ? 1 : 2].Value).ToList()));
            }
        }

        /// <summary>
        /// Hands the tokens to the action they name. An action that throws fails its line.
        /// </summary>
        private async Task<string> RunLineAsync(List<string> tokens)
        {
            if (!mActions.TryGetValue(tokens[0], out var action))
            {
                return $"Unknown action '{tokens[0]}'.";
            }
            for (var i = 1; i < tokens.Count; i++)
            {
                if (mVariables.TryGetValue(tokens[i], out var value))
                {
                    tokens[i] = value.ToString("R", CultureInfo.InvariantCulture);
                }
            }
            try
            {
                return await action.ValidateAsync(tokens);
            }
            catch (Exception e)
            {
                return $"{action.Name} threw {e.GetType().Name}: {e.Message}";
            }
        }

        private void Record(TextWriter report, string check, string answer)
        {
            if (answer == null)
            {
                Passed++;
                report.WriteLine("  PASS " + check);
            }
            else
            {
                Failed++;
                report.WriteLine($"  FAIL {check} -> {answer}");
            }
        }

        #endregion
    }
}
