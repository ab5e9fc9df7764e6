using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("DRARODOR.GarnoDor.WebApi.Tests")]
