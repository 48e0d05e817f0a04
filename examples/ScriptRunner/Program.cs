// Does the test tool's part for the test script of 003: runs Hello.TestClass.Test() on the script
// runtime stand-in and prints the actions it recorded and the log.
//   TC_TESTED_APPS="Paint_NT=mspaint" TC_OS_NAME=Win7 mono ScriptRunner.exe
using System;
using FensaRex.TestComplete;

public static class ScriptRunner
{
    public static void Main()
    {
        Hello.TestClass.Test();
        ScriptHost.Actions.ForEach(Console.WriteLine);
        Console.WriteLine("Log:");
        ScriptHost.Log.ForEach(Console.WriteLine);
    }
}
