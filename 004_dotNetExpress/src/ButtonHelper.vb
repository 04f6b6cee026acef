''' <summary>
''' Declares the public class ButtonHelper; this body defines no members.
''' </summary>
Public Class ButtonHelper

End Class
