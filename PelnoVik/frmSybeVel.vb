' Declares an empty Windows form, visible only inside its assembly.
Option Strict Off
Option Explicit On

Friend Class frmSybeVel
	Inherits System.Windows.Forms.Form

End Class
