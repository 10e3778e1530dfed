Namespace GGImport

    ''' <summary>The import engine's declarations.</summary>
    Public Class GDeclaration

        ''' <summary>The kinds of definitions the engine keeps (the lists of the design menus).</summary>
        Public Enum EObjectName
            oBatch
            oImport
            oLine
            oBuilder
            oTranslation
        End Enum

    End Class

End Namespace
