// Stand-in for Autodesk.AutoCAD.EditorInput.Editor (continued): jigs, and distance and angle prompts (numbers
// typed on the command line; an angle is typed in degrees and given in radians).
using System;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        /// <summary>Runs a jig: its sampler reads the next typed point once, then the jig updates its entity.</summary>
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts(this);
            var status = jig.Sampler(prompts);
            if (status == SamplerStatus.Cancel) return new PromptResult(prompts.Last?.Status ?? PromptStatus.Cancel, "");
            jig.UpdateJig();
            return new PromptResult(PromptStatus.OK, "");
        }

        public PromptDoubleResult GetDistance(PromptDistanceOptions options) =>
            GetDouble(new PromptDoubleOptions(options.Message) { AllowNone = options.AllowNone, AllowZero = options.AllowZero, AllowNegative = options.AllowNegative,
                                                                DefaultValue = options.DefaultValue, UseDefaultValue = options.UseDefaultValue });

        public PromptDoubleResult GetAngle(PromptAngleOptions options)
        {
            var o = new PromptDoubleOptions(options.Message) { AllowNone = options.AllowNone, AllowZero = options.AllowZero, AllowNegative = true,
                                                               DefaultValue = options.DefaultValue * 180.0 / Math.PI, UseDefaultValue = options.UseDefaultValue };
            var r = GetDouble(o);
            return r.Status == PromptStatus.OK ? new PromptDoubleResult(PromptStatus.OK, r.StringResult, r.Value * Math.PI / 180.0) : r;
        }
    }
}
