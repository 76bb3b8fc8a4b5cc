Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' The tests' settings (bin/Tests.dll.config) under Mono: the first use of System.Web (the SOAP clients,
''' HttpUtility) in an AppDomain other than the first, such as the test runner's, swaps what
''' ConfigurationManager reads for the settings of an empty web application. Lee lets that swap happen
''' now, once, and puts the file's settings back.
''' </summary>
Module Ajustes
    Private listo As Boolean

    Sub Lee()
        If listo Then Return
        RuntimeHelpers.RunClassConstructor(GetType(System.Web.HttpRuntime).TypeHandle)
        Dim cliente = GetType(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem")
        GetType(ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {Activator.CreateInstance(cliente, True)})
        listo = True
    End Sub
End Module
