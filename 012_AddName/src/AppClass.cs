/*
 * Starts the program by running the Windows Forms message loop with a Form1 window, returning once
 * that window closes.
 */
using System;
using System.Windows.Forms;

namespace AddName
{
	public class AppClass
	{
		[MTAThread]
        private static void Main()
        {
            Application.Run(new Form1());
        }
	}
}
