''' <summary>
''' Holds a single friend function that takes a rule name and returns a Boolean.
''' </summary>
Module DAL_WCF_Matching_VB_Demo

    Friend Function RunWCF_VB_Demo(ByVal sNameOfRule As String) As Boolean


    End Function
End Module
