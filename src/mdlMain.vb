''' <summary>
''' What the wizard's forms and mdlProc share: the program folder, the one instance of each step,
''' the database engine helper and the grid's row kinds.
''' </summary>
Module mdlMain

    ' The program folder with a trailing separator, set by FormCombine1's Load.
    Friend gsAppPath As String = ""
    ' Today's date as text, used in backup file names.
    Friend gsToday As String = Format(Now, "yyyyMMdd")

    Friend frmCombine1 As FormCombine1
    Friend frmCombine2 As FormCombine2
    Friend frmCombine3 As FormCombine3

    Friend gclsHandleDao As New ClassHandleDao

    ' The kind of each source row in FormCombine2's grid, kept in its hidden column 3.
    Friend Enum genumGridData
        eFixed = 0
        eValStandard = 1
        eValSijyo = 2
        eValPackage = 3
        eCriRoumu = 4
        eCriSizai = 5
        eCriKikai = 6
        eCriSijyo = 7
        eCriPackage = 8
        eCriPref = 9
        eExp = 10
    End Enum

    ''' <summary>
    ''' Closes every step of the wizard. The program ends when frmCombine1, its main form, closes.
    ''' </summary>
    Friend Sub UnloadAllForm()
        frmCombine3.Close()
        frmCombine2.Close()
        frmCombine1.Close()
    End Sub

End Module

Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            frmCombine1 = New FormCombine1
            frmCombine2 = New FormCombine2
            frmCombine3 = New FormCombine3
            MainForm = frmCombine1
        End Sub
    End Class
End Namespace
