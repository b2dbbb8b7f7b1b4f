Imports System.Windows

Namespace My

    ''' <summary>
    ''' My.Application, My.Computer and My.Windows for this WPF program (MyType Custom).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        Private ReadOnly s_Computer As New ThreadSafeObjectProvider(Of Devices.Computer)
        Private ReadOnly s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

        ''' <summary>
        ''' The running Application, with its MijnCommand and Info.
        ''' </summary>
        Friend ReadOnly Property Application As Global.VecozoMachtigingen.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.VecozoMachtigingen.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer As Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Windows As MyWindows
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' The compiler adds an m_X field and an X property for each Window of the program. The
        ''' property makes the window on first use; setting it to Nothing closes it.
        ''' </summary>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtension.Windows")>
        Friend NotInheritable Class MyWindows

            Private Shared Function Create__Instance__(Of T As {New, Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    Return New T()
                End If
                Return Instance
            End Function

            Private Sub Dispose__Instance__(Of T As Window)(ByRef instance As T)
                instance.Close()
                instance = Nothing
            End Sub

        End Class
    End Module

End Namespace
