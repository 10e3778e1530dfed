Namespace GPLApplication

    ''' <summary>
    ''' The applications of the suite. The parts name one application under several spellings;
    ''' each spelling stands at the value of its application.
    ''' </summary>
    Public Enum ApplicationEnum
        Importation = 1
        ApplicationGGImport = 1
        IqImport = 1
        Export = 2
        AppliGExport = 2
        GExport = 2
    End Enum

End Namespace
