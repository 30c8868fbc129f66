Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  Typed access to the images in My/Resources.resx, embedded as ElvoVio.Resources.resources.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        '''<summary>
        '''  The ResourceManager of this module, created on first use.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ElvoVio.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The image of the cloud button.
        '''</summary>
        Friend ReadOnly Property cloud() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cloud")
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  The image of the help buttons.
        '''</summary>
        Friend ReadOnly Property help() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help")
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  The image of the LCA button.
        '''</summary>
        Friend ReadOnly Property LCA() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LCA")
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
