using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("AppData.Tests")]
