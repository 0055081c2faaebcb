/*
 * Checks that DcmManager.Instance finds handlers by their DcmListener attribute (name, list,
 * priority) and runs them in priority order. Each handler appends to the static Calls list, and
 * each test clears it first. The [Collection("dcm")] attribute keeps these tests from running in
 * parallel with each other while they share that list.
 */
using System;
using System.Collections.Generic;
using belnetor.MDE.Shared.Customizing;
using Xunit;

namespace Shared.Tests
{
    /// <summary>
    /// Declared before FirstDcmHandler but given priority 20, so it runs second: the order comes
    /// from the priority, not from the declaration.
    /// </summary>
    [DcmListener("second", DCMDefinitionList.Belege_Sperren_SollBeleg, 20)]
    public class SecondDcmHandler : IDcmCallback
    {
        public void Entry(IDcmContext context) { DcmManagerTests.Calls.Add("second"); }
    }

    [DcmListener("first", DCMDefinitionList.Belege_Sperren_SollBeleg, 10)]
    public class FirstDcmHandler : IDcmCallback
    {
        public void Entry(IDcmContext context) { DcmManagerTests.Calls.Add("first"); }
    }

    [DcmListener("cancels", DCMDefinitionList.SollBelegLoad, 1)]
    public class CancelDcmHandler : IDcmCallback
    {
        /// <summary>
        /// Throws so that the chain stops; LaterDcmHandler, with priority 2, must therefore never
        /// run.
        /// </summary>
        public void Entry(IDcmContext context) { DcmManagerTests.Calls.Add("cancel"); throw new InvalidOperationException("stop"); }
    }

    [DcmListener("never", DCMDefinitionList.SollBelegLoad, 2)]
    public class LaterDcmHandler : IDcmCallback
    {
        public void Entry(IDcmContext context) { DcmManagerTests.Calls.Add("later"); }
    }

    [Collection("dcm")]
    public class DcmManagerTests
    {
        internal static readonly List<string> Calls = new List<string>();

        [Fact]
        public void Handlers_run_by_priority()
        {
            Calls.Clear();
            var ctx = new DcmContext(DCMDefinitionList.Belege_Sperren_SollBeleg, "cs", "user", 1);
            DcmManager.Instance.ExecuteDcm(ctx);
            Assert.Equal(new[] { "first", "second" }, Calls);
            Assert.False(ctx.Cancel);
        }

        [Fact]
        public void A_failing_handler_cancels_the_chain()
        {
            Calls.Clear();
            var ctx = new DcmContext(DCMDefinitionList.SollBelegLoad, "cs", "user", 1);
            DcmManager.Instance.ExecuteDcm(ctx);
            Assert.Equal(new[] { "cancel" }, Calls);
            // The handler's exception ends up in ctx.Exception and sets Cancel instead of escaping
            // from ExecuteDcm.
            Assert.True(ctx.Cancel);
            Assert.Equal("stop", ctx.Exception.Message);
        }

        [Fact]
        public void A_list_without_handlers_runs_nothing()
        {
            Calls.Clear();
            // NONE has no listener, so nothing runs and nothing throws.
            var ctx = new DcmContext(DCMDefinitionList.NONE, "cs", "user", 1);
            DcmManager.Instance.ExecuteDcm(ctx);
            Assert.Empty(Calls);
        }
    }
}
