using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("itemFenriVo.Tests")]
