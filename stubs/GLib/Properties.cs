// Stand-in for the outside GLib drawing library: assembly attributes. The tests place clicks
// through the canvas's world-to-screen mapping.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("TORVONIX.Tests")]
