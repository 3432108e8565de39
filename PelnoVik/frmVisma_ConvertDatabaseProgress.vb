''' <summary>
''' Declares a progress form that adds no code beyond its Form base.
''' </summary>
Friend Class frmVisma_ConvertDatabaseProgress
	Inherits System.Windows.Forms.Form

End Class
