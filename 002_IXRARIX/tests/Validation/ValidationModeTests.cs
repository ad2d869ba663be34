using System.IO;
using System.Linq;
using System.Threading.Tasks;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.ConcreteSection.Validation;
using IXRARIX.UI.Validation;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Validation
{
    [Collection("Controller")]
    public class ValidationModeTests
    {
        // The column of ProjectAnalysisTests with a dead load of 100 kip, 300 and 50 kip-in, saved by
        // the program, and a script with App's validation actions. Hand values: A = Ag + (n - 1) As
        // = 393.70 in², Ix = 19236 in⁴; the resultant moment of 1.4D (named LRFD 1) is
        // 1.4 × √(300² + 50²) = 425.80 kip-in; the centroid is not at y = 1, so that line fails.
        [Fact]
        public async Task ScriptRunsAgainstTheProgramsProject()
        {
            var project = ProjectAnalysisTests.NewColumn();
            var dead = project.ServiceCases.First();
            ProjectAnalysisTests.AddLoad(dead, 100, 300, 50);
            var folder = Directory.CreateTempSubdirectory().FullName;
            Assert.True(CS.Controller.SaveProjectAs(Path.Combine(folder, "Column" + CS.FileExtension)));
            File.WriteAllText(Path.Combine(folder, "Column" + Validator.ScriptExtension),
                "Analyze\nUncrackedProperties Area 393.70\nUncrackedProperties Ix 19236\n" +
                "UnityCheck MomentResultant \"LRFD 1\" 425.80\nUncrackedProperties Ycg 1\n");

            // App's validation mode, short of ending the process.
            ProjectAnalysisTests.Start();
            ValidationActions.AddCommands();
            Assert.True(Validator.Process.WantValidationMode(new[] { "/validate", folder }));
            var report = new StringWriter();
            await Validator.Process.RunAsync(ValidationActions.Open, new[] { CS.FileExtension }, report);

            Assert.True(Validator.Process.Failed == 1, report.ToString());
            Assert.Equal(4, Validator.Process.Passed);
            Assert.Contains("FAIL line 5: UncrackedProperties Ycg 1 -> UncrackedProperties: Expected 1 but the value is", report.ToString());
        }
    }
}
