using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace NorteTor.Tests
{
    public class PeriodicTaskTests
    {
        [Fact]
        public void EnlistedTasksRunRepeatedlyUntilCancelled()
        {
            var factory = new AtlasPeriodicTaskFactory();
            var cancel = new CancellationTokenSource();
            int runs = 0, otherRuns = 0;
            factory.EnlistTask(() => Interlocked.Increment(ref runs), 10, cancel.Token);
            factory.EnlistTask(() => Interlocked.Increment(ref otherRuns), 10, cancel.Token);
            factory.Execute();

            SpinWait.SpinUntil(() => runs >= 3 && otherRuns >= 3, 5000);
            Assert.True(runs >= 3 && otherRuns >= 3);
            cancel.Cancel();
            Thread.Sleep(100);
            int stoppedAt = runs;
            Thread.Sleep(100);
            Assert.InRange(runs, stoppedAt, stoppedAt + 1);
        }
    }
}
