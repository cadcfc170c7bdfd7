// ConnectorUpdaterPlan: a file transition the main panel runs when it opens (declared nowhere in 099; written from
// that call and ConnectorItemType): connectors an older version drew name only their assembly; the plan gives each
// such connector the instance ids of its assembly (source) and post (target), which this version follows. The post is
// the assembly's post in the connector's graphic group (the placement puts the three in one group), else its first.
using System;
using System.Linq;
using Common;

namespace BraviLia.VersionTools.TransitionPlans
{
    internal class ConnectorUpdaterPlan
    {
        public void ExecutePlan()
        {
            try
            {
                foreach (ConnectorItemType connector in PeltelinSigns.FindConnectorItemTypeInActiveDgnModel())
                {
                    if (!string.IsNullOrEmpty(connector.SourceItemId) && !string.IsNullOrEmpty(connector.TargetItemId))
                        continue;
                    AssemblyItemType assembly = ElementUtility.FindAssemblyByName(connector.AssemblyName);
                    if (assembly == null || !assembly.IsValid)
                        continue;
                    var posts = PeltelinSigns.FindAllPostsFromAssemblyElement(assembly.Element).Where(p => p.IsValid).ToList();
                    if (posts.Count == 0)
                        continue;
                    uint group = ElementUtility.GetGraphicGroupNumber(connector.Element);
                    PostItemType post = posts.FirstOrDefault(p => ElementUtility.GetGraphicGroupNumber(p.Element) == group) ?? posts[0];
                    connector.SourceItemId = ElementUtility.GetElementInstanceId(assembly.Element);
                    connector.TargetItemId = ElementUtility.GetElementInstanceId(post.Element);
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
    }
}
