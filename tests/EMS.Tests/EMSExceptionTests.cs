using System;
using System.IO;
using Xunit;

public class EMSExceptionTests
{
    [Fact]
    public void TheCallerReadsDescriptionAndCode()
    {
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try { Program.Main(new string[0]); }
        finally { Console.SetOut(console); }
        Assert.Equal("errorDesc: Product name is empty." + Environment.NewLine + "errorCode: 400" + Environment.NewLine, output.ToString());
    }
}
