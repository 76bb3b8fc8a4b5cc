/*
 * Tests the ELIMINATEMPORALES process from 015_My.dll, first started by name through
 * RunFromDatabase. Its eliminaTemporales method is then called by reflection with TEMP pointed at
 * a new folder. Only files with compiler-leftover extensions may be deleted there, and nota.txt
 * must remain.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using SQLCloud;
using Xunit;

public class Part015Tests
{
    [Fact]
    public void CompilerLeftoversInTempAreDeletedOtherFilesStay()
    {
        // The process starts from its name; its Main is as the code wrote it.
        Assert.Equal("", new SQLCloudTools().RunFromDatabase("ELIMINATEMPORALES", Datos.NuevaBase(), "", "SUP", "ESTACION01", ""));

        // A uniquely named folder keeps the real temp directory out of the test.
        var temp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(temp);
        foreach (var f in new[] { "a.vb", "b.dll", "c.pdb", "d.tmp", "e.out", "f.err", "g.cmdline", "nota.txt" })
            File.WriteAllText(Path.Combine(temp, f), "x");
        var anterior = Environment.GetEnvironmentVariable("TEMP");
        Environment.SetEnvironmentVariable("TEMP", temp);
        try
        {
            var tipo = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "015_My.dll")).GetTypes().First(t => t.Name == "MainClass");
            tipo.GetMethod("eliminaTemporales").Invoke(Activator.CreateInstance(tipo), null);
        }
        finally
        {
            // TEMP is restored in finally, so a throwing invocation does not leave later tests
            // pointed at this folder.
            Environment.SetEnvironmentVariable("TEMP", anterior);
        }
        // Seven of the eight files carry leftover extensions, so nota.txt must be the only file
        // left.
        Assert.Equal(new[] { "nota.txt" }, Directory.GetFiles(temp).Select(Path.GetFileName));
    }
}
