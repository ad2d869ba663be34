/*
 * Runs a validation script through Validator.Process the way App does: the test writes an empty
 * project file and a script beside it, registers two test actions, and runs the script with an
 * opener that only records the path it is given. It then checks the opened path, the pass and fail
 * counts and the report's failure text. Both actions are registered after WantValidationMode and
 * before RunAsync.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using IXRARIX.UI.Validation;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Validation
{
    [Collection("Controller")]
    public class ValidatorTests
    {
        // Waits like an analysis does, then passes.
        private class WaitAction : ActionCommand
        {
            public WaitAction() : base("TestWait")
            {
            }

            public override async Task<string> ValidateAsync(IReadOnlyList<string> tokens)
            {
                await Task.Delay(10);
                return null;
            }
        }

        // Checks the expected value of its line against a result of 2.
        private class ValueAction : SynchronousActionCommand
        {
            public ValueAction() : base("TestValue")
            {
            }

            protected override string Validate(IReadOnlyList<string> tokens)
            {
                // The value check runs only when the token count check returns null. In "TestValue
                // \"Case 1\" 3" the quoted case is a single token, so tokens[2] is "3", which is
                // compared against the fixed result 2 and fails.
                return CheckNumberOfTokens(tokens, 3) ?? ValidateValue(double.Parse(tokens[2]), 2.0);
            }
        }

        [Fact]
        public async Task ScriptReportsPassAndFailure()
        {
            var folder = Directory.CreateTempSubdirectory().FullName;
            File.WriteAllText(Path.Combine(folder, "Column.csp"), "");
            File.WriteAllText(Path.Combine(folder, "Column" + Validator.ScriptExtension), "// a check that passes, then one that fails\nTestWait\n\nTestValue \"Case 1\" 3\n");
            string opened = null;
            var report = new StringWriter();

            // The sequence App runs in validation mode, short of ending the process.
            Assert.True(Validator.Process.WantValidationMode(new[] { "/validate", folder }));
            Validator.Process.AddAction(new WaitAction());
            Validator.Process.AddAction(new ValueAction());
            // The opener returns null and only records the path, so this checks that Column.csp is
            // found by its .csp extension.
            await Validator.Process.RunAsync(path => { opened = path; return null; }, new[] { ".csp" }, report);

            Assert.Equal(Path.Combine(folder, "Column.csp"), opened);
            Assert.Equal(1, Validator.Process.Passed);
            Assert.Equal(1, Validator.Process.Failed);
            Assert.Contains("FAIL line 4: TestValue \"Case 1\" 3 -> TestValue: Expected 3 but the value is 2.", report.ToString());
        }
    }
}
