/*
 * Main divides by a zero decimal and prints the caught exception. eliminaTemporales calls
 * eliminaArchivo once per file pattern. Each call deletes the matching files that sit directly in
 * the TEMP directory, printing each name first.
 */
using System;
using System.IO;

public class MainClass
{

    public void Main()
    {
        try
        {
            // The default decimal is 0, so the division below always throws DivideByZeroException,
            // which the catch prints.
            decimal divisor = default;
            decimal result = Decimal.Divide(1, divisor);
        }
        catch (Exception ex)
        {
            Console.WriteLine(ex.ToString());
        }
    }

    public void eliminaTemporales()
    {
        eliminaArchivo("*.vb");
        eliminaArchivo("*.dll");
        eliminaArchivo("*.pdb");
        eliminaArchivo("*.tmp");
        eliminaArchivo("*.out");
        eliminaArchivo("*.err");
        eliminaArchivo("*.cmdline");
    }

    public void eliminaArchivo(string sTipoArchivo)
    {
        DirectoryInfo dir = new DirectoryInfo(Environment.GetEnvironmentVariable("TEMP"));
        int contArchivo = 0;
        // TopDirectoryOnly leaves the subfolders of TEMP untouched.
        foreach (var file in dir.EnumerateFiles(sTipoArchivo, SearchOption.TopDirectoryOnly))
        {
            contArchivo++;
            try
            {
                Console.WriteLine("Archivo: " + file.Name);
                file.Delete();
            }
            catch (Exception)
            {
                // A failed delete is skipped, so one locked file does not stop
                // the rest.
            }

            // The counter also counts failed deletes, so each pattern stops after its 2000th file
            // even if more remain.
            if (contArchivo == 2000)
                break;
        }
    }

}
