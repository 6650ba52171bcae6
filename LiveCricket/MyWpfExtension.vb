Namespace My

    ''' <summary>
    ''' My for a WPF program (MyType Custom): My.Application is the running Application and
    ''' My.Computer the machine.
    ''' </summary>
    <HideModuleName()>
    Friend Module MyWpfExtension

        Private ReadOnly ComputerInstance As New Devices.Computer

        Friend ReadOnly Property Application As Application
            Get
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        Friend ReadOnly Property Computer As Devices.Computer
            Get
                Return ComputerInstance
            End Get
        End Property

    End Module

End Namespace

Partial Class Application

    ''' <summary>
    ''' The program's assembly: its version, name and folder.
    ''' </summary>
    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        Get
            Return New ApplicationServices.AssemblyInfo(GetType(Application).Assembly)
        End Get
    End Property

End Class
