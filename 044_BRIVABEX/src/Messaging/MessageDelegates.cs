/*
 * Signature for a handler that takes a message string and returns a reply string.
 */
using System;
using System.Windows.Forms;

namespace BRIVABEX.Messaging
{
   internal delegate String ReceivedMessageDelegate(String message);
}
