using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("AppData.Tests")]
[assembly: InternalsVisibleTo("C1DataExpress")]
