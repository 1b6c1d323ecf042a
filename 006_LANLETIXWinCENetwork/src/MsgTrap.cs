using System;
using System.Collections;
using Microsoft.WindowsCE.Forms;

namespace LANLETIX.WinCE.Network {
    /*
    * A simple struct to hold the pair of Window Message and associated Handler
    */
    internal struct MsgTrap : System.IComparable {
        private int msgNum;
        WM_Delegate WM_Handler;

        /*
        * Used to construct a new MsgTrap struct
        */
        public MsgTrap(int m_MsgNum, WM_Delegate m_WM_Handler) {
            msgNum = m_MsgNum;
            WM_Handler = m_WM_Handler;
        }

        /*
        * This is used to invoke the handler from the calling code, it
        * allows the handler to be private instead of public.
        */
        public void InvokeHandler(ref Message m) {
            // A default MsgTrap has a null handler, so this call throws unless the trap came from
            // the constructor.
            WM_Handler(ref m);
        }

        /*
        * Used to compare MsgTrap Struts
        */
        public static bool operator == (MsgTrap x, MsgTrap y) {
            // Only the message number is compared and the handler is ignored, so two traps for the
            // same message are equal even with different handlers.
            return x.msgNum == y.msgNum;
        }

        /*
        * Used to compare MsgTrap Structs
        */
        public static bool operator != (MsgTrap x, MsgTrap y) {
            return ! (x.msgNum == y.msgNum);
        }

        /*
        * Used to compare the current object with another object
        */
        public override bool Equals(object obj) {
            // Null or any other type gives false.
            return obj is MsgTrap && this == (MsgTrap) obj;
        }

        /*
        * Used to get a hash code
        */
        public override int GetHashCode() {
            // This hashes the message number alone, which keeps it consistent with ==.
            return msgNum.GetHashCode();
        }

        /*
        * Used to return an implementation of IComparer that can
        * be used to sort MsgTrap structs by Msg Number
        */
        public static IComparer sortMsg() {
            return new sortMsgHelper();
        }

        /*
        * Used to comare the current structs MsgNum to obj
        */
        public int CompareTo(object obj) {
            // Null is not a MsgTrap, so it throws rather than sorting first.
            if (obj is MsgTrap) {
                return msgNum.CompareTo(((MsgTrap) obj).msgNum);
            }
            throw new ArgumentException("object is not a MsgTrap");
        }

        /*
        * The helper class used to provide the IComparer implementation
        * for the sortMsg method
        */
        private class sortMsgHelper : IComparer {
            public int Compare(Object x, Object y) {
                if ((!(x is MsgTrap)) || (!(y is MsgTrap))) {
                    throw new ArgumentException("object is not a MsgTrap");
                }
                return ((MsgTrap) x).msgNum.CompareTo(((MsgTrap) y).msgNum);
            }
        }
    }
}
