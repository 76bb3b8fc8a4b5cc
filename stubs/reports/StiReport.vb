' Stand-in for the report engine's report component, the type of StiReport1 that 001's
' Form1.Designer.vb places on its form and sets up (nothing in the code uses it afterwards). It only
' holds what the designer sets.
Namespace Stimulsoft.Report
    Public Class StiReport
        Public CookieContainer As System.Net.CookieContainer
        Public EngineVersion As Engine.StiEngineVersion
        Public ReferencedAssemblies As String()
        Public ReportAlias As String
        Public ReportGuid As String
        Public ReportName As String
        Public ReportSource As String
        Public ReportUnit As StiReportUnitType
        Public ScriptLanguage As StiReportLanguageType
        Public UseProgressInThread As Boolean
    End Class

    Public Enum StiReportUnitType
        Centimeters
    End Enum

    Public Enum StiReportLanguageType
        CSharp
    End Enum
End Namespace

Namespace Stimulsoft.Report.Engine
    Public Enum StiEngineVersion
        EngineV2
    End Enum
End Namespace
