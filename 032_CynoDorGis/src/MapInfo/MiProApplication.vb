Imports CynoDor.Interop.MI17
Imports MapInfo.Types

Namespace MapInfo

    ''' <summary>
    ''' MapInfo Pro in-process (031's way in: MapInfo.Types.IMapInfoPro) seen as the automation object Common works on,
    ''' so Application and Data run the same MapBasic over both. Name, version and path come from MapBasic as 031's
    ''' Common read them; the last error is the MapBasicException of the last failed Do/Eval.
    ''' </summary>
    Friend Class MiProApplication
        Implements MapInfoApplication

        Private ReadOnly _miPro As IMapInfoPro

        Public Sub New(miPro As IMapInfoPro)
            _miPro = miPro
        End Sub

        Public Sub [Do](command As String) Implements MapInfoApplication.Do
            Try
                _miPro.RunMapBasicCommand(command, False)
            Catch ex As Exception
                SetLastError(ex)
                Throw
            End Try
        End Sub

        Public Function Eval(expression As String) As String Implements MapInfoApplication.Eval
            Try
                Return _miPro.EvalMapBasicCommand(expression)
            Catch ex As Exception
                SetLastError(ex)
                Throw
            End Try
        End Function

        Private Sub SetLastError(ex As Exception)
            LastErrorCode = If(TryCast(ex, MapBasicException)?.ErrorCode, 0)
            LastErrorMessage = ex.Message
        End Sub

        Public ReadOnly Property Name As String Implements MapInfoApplication.Name
            Get
                Return If(Eval("SystemInfo(4)").ToBool, "Mapinfo Runtime", "MapInfo Pro")
            End Get
        End Property

        Public ReadOnly Property Version As String Implements MapInfoApplication.Version
            Get
                Return Eval("SystemInfo(3)")
            End Get
        End Property

        ''' <summary>The program folder (ends with a backslash, so its directory is the folder itself).</summary>
        Public ReadOnly Property FullName As String Implements MapInfoApplication.FullName
            Get
                Return Eval("ProgramDirectory$()")
            End Get
        End Property

        Public Property LastErrorCode As Integer Implements MapInfoApplication.LastErrorCode
        Public Property LastErrorMessage As String Implements MapInfoApplication.LastErrorMessage

        ''' <summary>The .NET API has no COM collections of MapBasic applications and table rows.</summary>
        Public ReadOnly Property MBApplications As Object Implements MapInfoApplication.MBApplications
            Get
                Throw New NotSupportedException("MBApplications (COM) with IMapInfoPro")
            End Get
        End Property

        Public ReadOnly Property MIMapGen As Object Implements MapInfoApplication.MIMapGen
            Get
                Throw New NotSupportedException("MIMapGen (COM) with IMapInfoPro")
            End Get
        End Property

        ''' <summary>In-process MapInfo Pro shows while it has a main window; the .NET API cannot hide it.</summary>
        Public Property Visible As Boolean Implements MapInfoApplication.Visible
            Get
                Return _miPro.MainHwnd <> IntPtr.Zero
            End Get
            Set(value As Boolean)
                Throw New NotSupportedException("Visible (COM) with IMapInfoPro")
            End Set
        End Property
    End Class
End Namespace
