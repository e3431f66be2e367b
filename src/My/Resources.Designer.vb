Option Strict On
Option Explicit On

Namespace My.Resources

    'A strongly typed resource class for My/Resources.resx, in the style the resource generator
    'writes.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Practice2.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        ''' <summary>The password is wrong.</summary>
        Friend ReadOnly Property MainString1() As String
            Get
                Return ResourceManager.GetString("MainString1", resourceCulture)
            End Get
        End Property

        ''' <summary>Quit the program?</summary>
        Friend ReadOnly Property MainString2() As String
            Get
                Return ResourceManager.GetString("MainString2", resourceCulture)
            End Get
        End Property

        ''' <summary>The program is already running.</summary>
        Friend ReadOnly Property MainString3() As String
            Get
                Return ResourceManager.GetString("MainString3", resourceCulture)
            End Get
        End Property

        ''' <summary>The PC date is earlier than the last use. Check the PC clock.</summary>
        Friend ReadOnly Property MainString4() As String
            Get
                Return ResourceManager.GetString("MainString4", resourceCulture)
            End Get
        End Property

        ''' <summary>The licence has expired or is not registered.</summary>
        Friend ReadOnly Property MainString5() As String
            Get
                Return ResourceManager.GetString("MainString5", resourceCulture)
            End Get
        End Property

        ''' <summary>This licence is for another PC.</summary>
        Friend ReadOnly Property MainString6() As String
            Get
                Return ResourceManager.GetString("MainString6", resourceCulture)
            End Get
        End Property

        ''' <summary>A running session cannot be edited.</summary>
        Friend ReadOnly Property MainString11() As String
            Get
                Return ResourceManager.GetString("MainString11", resourceCulture)
            End Get
        End Property

        ''' <summary>Lap 0 cannot be edited.</summary>
        Friend ReadOnly Property MainString12() As String
            Get
                Return ResourceManager.GetString("MainString12", resourceCulture)
            End Get
        End Property

        ''' <summary>The lap mail was sent.</summary>
        Friend ReadOnly Property MainString13() As String
            Get
                Return ResourceManager.GetString("MainString13", resourceCulture)
            End Get
        End Property

        ''' <summary>The lap mail could not be sent.</summary>
        Friend ReadOnly Property MainString14() As String
            Get
                Return ResourceManager.GetString("MainString14", resourceCulture)
            End Get
        End Property

        ''' <summary>Check the network and the mail address in Config.</summary>
        Friend ReadOnly Property MainString15() As String
            Get
                Return ResourceManager.GetString("MainString15", resourceCulture)
            End Get
        End Property

        ''' <summary>Lap mail is off. Turn it on in Config.</summary>
        Friend ReadOnly Property MainString16() As String
            Get
                Return ResourceManager.GetString("MainString16", resourceCulture)
            End Get
        End Property

        ''' <summary>Registered. Start the program again.</summary>
        Friend ReadOnly Property AboutString0() As String
            Get
                Return ResourceManager.GetString("AboutString0", resourceCulture)
            End Get
        End Property

        ''' <summary>The pass code is wrong.</summary>
        Friend ReadOnly Property AboutString1() As String
            Get
                Return ResourceManager.GetString("AboutString1", resourceCulture)
            End Get
        End Property

        ''' <summary>This PC is not licensed for this pass code.</summary>
        Friend ReadOnly Property AboutString2() As String
            Get
                Return ResourceManager.GetString("AboutString2", resourceCulture)
            End Get
        End Property

        ''' <summary>The licence server cannot be reached. Check the network.</summary>
        Friend ReadOnly Property AboutString3() As String
            Get
                Return ResourceManager.GetString("AboutString3", resourceCulture)
            End Get
        End Property

        ''' <summary>Enter the pass code.</summary>
        Friend ReadOnly Property AboutString4() As String
            Get
                Return ResourceManager.GetString("AboutString4", resourceCulture)
            End Get
        End Property

        ''' <summary>Not registered</summary>
        Friend ReadOnly Property LicenseString1() As String
            Get
                Return ResourceManager.GetString("LicenseString1", resourceCulture)
            End Get
        End Property

        ''' <summary>Pass code {0}  Expires {1}</summary>
        Friend ReadOnly Property LicenseString2() As String
            Get
                Return ResourceManager.GetString("LicenseString2", resourceCulture)
            End Get
        End Property

        ''' <summary>Delete all lap and noise data? Both databases are backed up first.</summary>
        Friend ReadOnly Property ConfigString1() As String
            Get
                Return ResourceManager.GetString("ConfigString1", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
