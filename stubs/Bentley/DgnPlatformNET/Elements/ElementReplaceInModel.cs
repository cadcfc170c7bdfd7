// Stand-in for the host's element write-back (Bentley.DgnPlatformNET.Elements.Element.ReplaceInModel) for every element kind:
// this element's data takes the original's place (and id) in its model.
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public static class ElementReplaceInModel
    {
        extension(Element element)
        {
            /// <summary>Writes this element over the original's copy in its model.</summary>
            public StatusInt ReplaceInModel(Element original)
            {
                ModelData model = original.Data.Model;
                int index = model == null ? -1 : model.Elements.IndexOf(original.Data);
                if (index < 0)
                    return StatusInt.Error;
                if (!ReferenceEquals(original.Data, element.Data))
                {
                    element.Data.Id = original.Data.Id;
                    element.Data.Model = model;
                    model.Elements[index] = element.Data;
                    original.Data.Model = null;
                }
                return StatusInt.Success;
            }
        }
    }
}
