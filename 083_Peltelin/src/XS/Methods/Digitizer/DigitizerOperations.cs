/*
 * Keeps the Application passed to its constructor in the App field.
 */
using Peltelin.Helpers;

namespace Peltelin.XS.Methods.Digitizer
{
  internal class DigitizerOperations
  {

    Application App;

    internal DigitizerOperations(Application app)
    {
      App = app;
    }

  }
}
