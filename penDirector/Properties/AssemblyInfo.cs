using System.Runtime.CompilerServices;

// The tests start penDirector through penDirectorApp.Main and reach its forms.
[assembly: InternalsVisibleTo("penDirector.Tests")]
