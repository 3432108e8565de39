' The tests reach the program's own modules and forms, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>
