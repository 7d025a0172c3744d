Option Strict On
Option Explicit On

Namespace My.Resources

    ' Obrazy z Resources.resx (ikony menu i przycisków, grafika nowej wersji).
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("KorektyZbiorczeSGT.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Settings_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Settings_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Log_Out_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Log_Out_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Subiekt_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Subiekt_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cancel_16x161() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cancel_16x161"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NowaWersjaPlaska_270x25() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NowaWersjaPlaska_270x25"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
