Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The project's string resources, read by name from the embedded SolraVex.Resources.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  The ResourceManager of this module.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SolraVex.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The culture used for every lookup; Nothing means the current UI culture.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a string similar to An ACIS part was found: its holes may not be made correctly.
        '''</summary>
        Friend ReadOnly Property SN_ACISPARTFOUND() As String
            Get
                Return ResourceManager.GetString("SN_ACISPARTFOUND", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Applying holes...
        '''</summary>
        Friend ReadOnly Property SN_APPLYHOLES() As String
            Get
                Return ResourceManager.GetString("SN_APPLYHOLES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Close.
        '''</summary>
        Friend ReadOnly Property SN_CLOSE() As String
            Get
                Return ResourceManager.GetString("SN_CLOSE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Delete the existing drill holes?
        '''</summary>
        Friend ReadOnly Property SN_DELETINGEXISTINGHOLES() As String
            Get
                Return ResourceManager.GetString("SN_DELETINGEXISTINGHOLES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Drills applied:
        '''</summary>
        Friend ReadOnly Property SN_DRILLCREATED() As String
            Get
                Return ResourceManager.GetString("SN_DRILLCREATED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Drilling parts found:
        '''</summary>
        Friend ReadOnly Property SN_EVALUATEDRILLS() As String
            Get
                Return ResourceManager.GetString("SN_EVALUATEDRILLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Removing floating hole.
        '''</summary>
        Friend ReadOnly Property SN_REMOVINGFLOATINGHOLE() As String
            Get
                Return ResourceManager.GetString("SN_REMOVINGFLOATINGHOLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Searching for drilling parts...
        '''</summary>
        Friend ReadOnly Property SN_SEARCHDRILLS() As String
            Get
                Return ResourceManager.GetString("SN_SEARCHDRILLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Searching for parts to drill...
        '''</summary>
        Friend ReadOnly Property SN_SEARCHING() As String
            Get
                Return ResourceManager.GetString("SN_SEARCHING", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a string similar to Updating...
        '''</summary>
        Friend ReadOnly Property SN_UPDATING() As String
            Get
                Return ResourceManager.GetString("SN_UPDATING", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
