/*
 * Event data that carries a single name string.
 */
using System;

namespace MDLAddinKeyin
{
    public class CustomEventArgs : System.EventArgs
    {
        public string Name { get; set; }
    }
}
