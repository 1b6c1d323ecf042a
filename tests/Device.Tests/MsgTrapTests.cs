/*
 * Checks that MsgTrap compares, hashes and sorts by message number alone, ignoring the handler it
 * wraps, and that InvokeHandler passes the message to that handler by reference.
 */
using System;
using System.Collections;
using LANLETIX.WinCE.Network;
using Microsoft.WindowsCE.Forms;
using Xunit;

namespace Device.Tests
{
    public class MsgTrapTests
    {
        /// <summary>
        /// Writes the message number into LParam, so the test can see that the handler ran and
        /// which message it got.
        /// </summary>
        static void Handler(ref Message m) { m.LParam = new IntPtr(m.Msg); }
        static void Other(ref Message m) { }

        [Fact]
        public void TrapsAreEqualAndSortByMessageNumberAloneAndInvokeTheirHandler()
        {
            var a = new MsgTrap(0x312, Handler);
            // The handlers differ and the numbers match, yet the traps are equal.
            Assert.True(a == new MsgTrap(0x312, Other));
            Assert.True(a.Equals(new MsgTrap(0x312, Other)));
            Assert.Equal(a.GetHashCode(), new MsgTrap(0x312, Other).GetHashCode());
            Assert.True(a != new MsgTrap(0x313, Handler));
            // Null and a plain int with the same number are both unequal, so Equals only matches
            // other MsgTrap instances.
            Assert.False(a.Equals(null));
            Assert.False(a.Equals(0x312));

            var traps = new ArrayList { new MsgTrap(30, Handler), new MsgTrap(10, Handler), new MsgTrap(20, Handler) };
            // sortMsg orders traps by ascending message number: 30, 10, 20 becomes 10, 20, 30.
            traps.Sort(MsgTrap.sortMsg());
            Assert.True((MsgTrap)traps[0] == new MsgTrap(10, Other) && (MsgTrap)traps[2] == new MsgTrap(30, Other));
            Assert.True(new MsgTrap(1, Handler).CompareTo(new MsgTrap(2, Handler)) < 0);
            // Comparing with null or with anything that is not a MsgTrap throws ArgumentException
            // instead of returning an order.
            Assert.Throws<ArgumentException>(() => new MsgTrap(1, Handler).CompareTo(null));
            Assert.Throws<ArgumentException>(() => MsgTrap.sortMsg().Compare(new MsgTrap(1, Handler), "x"));

            var m = Message.Create(IntPtr.Zero, 0x312, IntPtr.Zero, IntPtr.Zero);
            // The message is passed by reference, so the handler's change to LParam is visible
            // here.
            a.InvokeHandler(ref m);
            Assert.Equal(new IntPtr(0x312), m.LParam);
        }
    }
}
