/*
 * Checks that RuleManager.Instance gives the same object on each read, and that ProcessWave with
 * all-null arguments throws ArgumentNullException.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Xunit;

namespace Bentley.RalmeNo.Objects.RuleManagement.Tests
{
    public class RuleManagerTests
    {
        [Fact]
        public void ManagerIsOneAndRefusesAWaveWithoutChanges()
        {
            RuleManager manager = RuleManager.Instance;
            Assert.Same(manager, RuleManager.Instance);
            Assert.Throws<ArgumentNullException>(() => manager.ProcessWave(null, null, null, false));
        }
    }
}
