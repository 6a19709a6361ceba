namespace RenmeLix.Controls
{
    // The build-out grid columns named by the layer parameter files' using directive live here.
}
