' The program's tests drive its own classes (AppMain, HubClass, MenuManager) from the test assembly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("elvobexmanager.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("elvobexmanager.Evaluation.Tests")>
