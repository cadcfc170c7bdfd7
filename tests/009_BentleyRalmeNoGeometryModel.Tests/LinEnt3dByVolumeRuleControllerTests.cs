using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace GeometryModel.Tests
{
    // A controller that edits an existing pond rule: values the user sets reach the rule when it is updated.
    public class LinEnt3dByVolumeRuleControllerTests
    {
        // The object space the controller listens to; nothing changes in it here.
        private sealed class QuietTracker : RealProxy
        {
            public QuietTracker() : base(typeof(IObjectTracker)) { }

            public override IMessage Invoke(IMessage msg)
            {
                return new ReturnMessage(null, null, 0, null, (IMethodCallMessage)msg);
            }
        }

        [Fact]
        public void FreeBoardSetOnAnExistingRuleReachesTheRuleOnUpdate()
        {
            LinEnt3dByVolumeRule rule = LinEnt3dByVolumeRule.Create();
            // The rule's entry tags: target volume 1, side slope 2, free board 3.
            rule.AddEntry(1, new VolumeEntry(1000.0));
            rule.AddEntry(2, new SlopeEntry(0.25));
            rule.AddEntry(3, new DistanceEntry(1.0));
            var controller = new LinEnt3dByVolumeRuleController((IObjectTracker)new QuietTracker().GetTransparentProxy(), rule);

            controller.SetFreeBoard(new DistanceEntry(2.5));
            controller.UpdateRule();

            Assert.Equal(2.5, rule.FreeBoard.Value);
        }
    }
}
