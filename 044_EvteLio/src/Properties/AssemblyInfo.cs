// The program's title, read by its About box and message boxes (ProjectLibrary.GetAppTitle, AboutCode); the same
// text as its window's title.
using System.Reflection;

[assembly: AssemblyTitle("ECT Oscilloscope")]
