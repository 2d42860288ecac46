' The main menu's tests drive its modules and forms, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ECTMainMenu.Tests")>
