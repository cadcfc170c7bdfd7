// Stand-in for the civil engine's command handler provider (declared by no part): registered per domain class with
// ObjectHandlerManager.RegisterCommandHandlerProvider, it makes the command handler of a type for an object.
// Compiled with this library because it names its CommandHandler.
using System;
using Bentley.RalmeNo.Objects.Presentation.MSCommands;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public abstract class CommandHandlerProvider
    {
        /// <summary>The handler of handlerType for obj, or null when the provider has none.</summary>
        public abstract CommandHandler GetCommandHandler(Type handlerType, object obj, IObjectSpace objectSpace);
    }
}
