' The tests reach the modules' Friend members (the licence search and its state).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SyvaVex.Tests")>
