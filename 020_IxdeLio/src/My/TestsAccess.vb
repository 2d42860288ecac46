' The tests (tests/IxdeLio.Tests) reach the editor's own forms and modules, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IxdeLio.Tests")>
