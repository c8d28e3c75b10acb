Namespace My
    ''' <summary>
    ''' The WPF form of My.Application: the running Application (Application.xaml), with its
    ''' Dispatcher and Resources.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        Friend ReadOnly Property Application As Global.RemoteDisplay.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.RemoteDisplay.Application)
            End Get
        End Property
    End Module
End Namespace
