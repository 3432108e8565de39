' The tests reach the core's modules (the export writers, the format readers), which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>
