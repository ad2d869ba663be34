using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using IXRARIX.Core.Pipeline;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Core
{
    public class PipelineTests
    {
        private class Result : IPipelineResult
        {
            public Result(string text, TaskInfo info)
            {
                Text = text;
                TaskInfo = info;
            }

            public string Text { get; }
            public TaskInfo TaskInfo { get; }
            public IPipelineResult WithLog(PipelineLog log) => new Result(Text, TaskInfo.WithLog(log));
        }

        // A stage that appends its name to its input; the first stage may be held at a gate.
        private class Stage : BaseThread<string, Result>
        {
            private readonly string mName;
            public ManualResetEventSlim Gate = new ManualResetEventSlim(true);
            public ManualResetEventSlim Entered = new ManualResetEventSlim();

            public Stage(string name) => mName = name;

            protected override Result Work(string copy, EventTaskProgress progress, CancellationToken token)
            {
                Entered.Set();
                Gate.Wait();
                return new Result(copy + ">" + mName, new TaskInfo(Enumerable.Empty<string>()));
            }

            protected override void FixReferences(Result result, string data)
            {
            }

            protected override Result MakeFaultedTask(PipelineError error) => new Result(null, new TaskInfo(error));
        }

        // Two stages in the shape of the program's analysis pipeline: the second reads what the first handed on.
        private class TwoStagePipeline : BasePipeline
        {
            public readonly Stage First = new Stage("mesh");
            public readonly Stage Second = new Stage("analysis");
            public readonly List<string> Done = new List<string>();
            public readonly TaskCompletionSource<bool> Finished = new TaskCompletionSource<bool>();
            public string Model;
            private string mMesh;

            public override void StartAtBegining() => CancelThenStart(async source =>
            {
                if (await Run(First, "Meshing", copy => Model, r => Done.Add(mMesh = r.Text), source))
                {
                    await Run(Second, "Analysis", copy => mMesh, r => { Done.Add(r.Text); Finished.SetResult(true); }, source);
                }
            }, () => Status = "Starting");

            public override void StartAtLoads() => StartAtBegining();
            public override void OnAllLevelChange() => Cancel();
            public override void OnLoadLevelChange() => Cancel();
            protected override double Offset => 0;
        }

        [Fact]
        public async Task StagesRunInOrder()
        {
            var pipeline = new TwoStagePipeline { Model = "model" };
            pipeline.StartAtBegining();
            await pipeline.Finished.Task.WaitAsync(TimeSpan.FromSeconds(10));
            Assert.Equal(new[] { "model>mesh", "model>mesh>analysis" }, pipeline.Done);
        }

        [Fact]
        public async Task RestartDropsStaleResult()
        {
            var pipeline = new TwoStagePipeline { Model = "old" };
            pipeline.First.Gate.Reset();
            pipeline.StartAtBegining();
            Assert.True(pipeline.First.Entered.Wait(TimeSpan.FromSeconds(10)));
            // The model changes while the first run is meshing; its mesh of the old model comes after the restart.
            pipeline.Model = "new";
            pipeline.StartAtBegining();
            pipeline.First.Gate.Set();
            await pipeline.Finished.Task.WaitAsync(TimeSpan.FromSeconds(10));
            Assert.Equal(new[] { "new>mesh", "new>mesh>analysis" }, pipeline.Done);
        }
    }
}
