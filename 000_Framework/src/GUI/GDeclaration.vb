Namespace GUI

    ''' <summary>
    ''' The enums of GUI. The parts name one value under several spellings; each spelling stands
    ''' at the value it means.
    ''' </summary>
    Public Module GDeclaration

        ''' <summary>Kind of standard question GMessageBox.Display asks; the default is a Yes/No confirmation.</summary>
        Public Enum ETypeMessageBox
            TypeYesNo = 0
            MsgYesNo = 0
        End Enum

        ''' <summary>Numbers of GUI's global messages (button captions and the like) in its message file.</summary>
        Public Enum EGGUIDglobalMessages
            GUIDMOK = 1
            GUIDMCancel = 2
            EGUICancel = 2
            ECancel = 2
            EGMCancel = 2
            EGUIClose = 3
            EGUIGClose = 3
            gmClose = 3
            gmOpen = 4
            gmDelete = 5
            EGUIDeleteButtonText = 5
            EGUIRefresh = 6
            EProgress = 7
            ETransfert = 8
            EGMSaveAs = 9
            EGMLoadFile = 10
            EGMPath = 11
        End Enum

        ''' <summary>The panels of a status bar (GStatusBar.State).</summary>
        Public Enum StatusPanels
            PalNull = 1
        End Enum

    End Module

End Namespace
