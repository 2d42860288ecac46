' The tests (tests/ZenteVex.Tests) reach the memory interface's own modules, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZenteVex.Tests")>
