Namespace My.Resources

    ''' <summary>
    ''' The strings of Resources.resx: the Type column's text of each kind of element and the column
    ''' headers.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("INtimeAddin100.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property IDS_SERVER() As String
            Get
                Return ResourceManager.GetString("IDS_SERVER")
            End Get
        End Property

        Friend ReadOnly Property IDS_POLL() As String
            Get
                Return ResourceManager.GetString("IDS_POLL")
            End Get
        End Property

        Friend ReadOnly Property IDS_INT() As String
            Get
                Return ResourceManager.GetString("IDS_INT")
            End Get
        End Property

        Friend ReadOnly Property IDS_MEM() As String
            Get
                Return ResourceManager.GetString("IDS_MEM")
            End Get
        End Property

        Friend ReadOnly Property IDS_CLIENT() As String
            Get
                Return ResourceManager.GetString("IDS_CLIENT")
            End Get
        End Property

        Friend ReadOnly Property IDS_NAME() As String
            Get
                Return ResourceManager.GetString("IDS_NAME")
            End Get
        End Property

        Friend ReadOnly Property IDS_TYPE() As String
            Get
                Return ResourceManager.GetString("IDS_TYPE")
            End Get
        End Property
    End Module
End Namespace
