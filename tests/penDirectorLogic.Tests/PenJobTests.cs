using Xunit;

namespace penDirectorLogic.Tests
{
    public class PenJobTests
    {
        /// <summary>A pen without strokes is not synchronized: the transaction says NODATA.</summary>
        [Fact]
        public void EmptyPenReportsNoData()
        {
            Env.Init();
            Visual visual = new Visual();
            PenManager.Instance.SynchronizePen(Env.DockPen("EMPTY-1", "type=UltimateSmallMem\n"), visual);
            visual.Wait();
            Assert.Equal(StatusType.NODATA, visual.Report.Common.Status);
        }
    }
}
