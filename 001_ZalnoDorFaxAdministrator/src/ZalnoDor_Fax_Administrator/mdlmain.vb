Namespace ZalnoDor_Fax_Administrator
Module mdlmain
    ''' <summary>
    ''' The open Fax Appliance Setup window, set in its Load.
    ''' </summary>
    Public fmain As GalnoRen.faxappliancesetup

    ''' <summary>
    ''' The open Database Host dialog, or Nothing.
    ''' </summary>
    Public fdbhost As dbhost

    Public MasterDatabaseDatabase As String = "zalnodor"

    Sub Main()
        Application.Run(New GalnoRen.faxappliancesetup)
    End Sub
End Module
End Namespace
