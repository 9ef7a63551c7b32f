Imports System
Imports System.Windows.Forms

Namespace Controls

    ''' <summary>
    ''' Only an ArgumentOutOfRangeException raised while handling the listed mouse, key and notify
    ''' messages is swallowed; every other exception still propagates.
    ''' </summary>
    Friend Class SafeListView
        Inherits ListView

        Protected Overrides Sub WndProc(ByRef m As Message)
            Try
                MyBase.WndProc(m)
            Catch ex As ArgumentOutOfRangeException When IsRecoverableListViewMessage(m.Msg)
                ' Recover from intermittent WinForms internal native handle state lost errors.
            End Try
        End Sub

        ''' <summary>
        ''' The codes are WM_NOTIFY, its reflected form, mouse-button messages and
        ''' WM_KEYDOWN/WM_KEYUP.
        ''' </summary>
        Private Shared Function IsRecoverableListViewMessage(messageId As Integer) As Boolean
            ' Avoid suppressing other ArgumentOutOfRangeException paths to preserve real diagnostics.
            Select Case messageId
                Case &H4E,   ' WM_NOTIFY
                     &H204E, ' WM_REFLECT+WM_NOTIFY
                     &H201, &H202, &H203, &H204, &H205, &H100, &H101
                    Return True
                Case Else
                    Return False
            End Select
        End Function

    End Class

End Namespace
