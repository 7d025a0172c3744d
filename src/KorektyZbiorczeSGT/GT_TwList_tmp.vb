''' <summary>
''' Declares a public class with no fields, properties or methods.
''' </summary>
Public Class GT_TwList_tmp
End Class
