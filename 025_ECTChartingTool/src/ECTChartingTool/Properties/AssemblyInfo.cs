// The program's title, read by its About box and message and input boxes (ProjectLibrary.GetAppTitle); the name the
// main menu looks for its windows by.
using System.Reflection;

[assembly: AssemblyTitle("ECT Charting Tool")]
