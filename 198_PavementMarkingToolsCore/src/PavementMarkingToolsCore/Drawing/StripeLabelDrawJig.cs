/*
 * Labels a picked stripe with a multileader that shows the stripe's width and color, placed
 * interactively. The command first checks that the leader style, text style and layer named in the
 * settings exist. It then prompts for a stripe, confirms that it is a marking entity, and anchors
 * the leader at the curve point closest to the pick. A hidden MLeader is appended to the current
 * space and handed to the jig. During dragging, Sampler supplies the cursor point and Update
 * builds the leader once the cursor leaves the anchor, then moves its end and flips its dogleg.
 * The transaction commits only when the drag ends with OK.
 */
extern alias PlaceBlockGroupCore;
using System;
using System.Linq;
using System.Windows;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using PavementMarkingToolsCore.Properties;

namespace PavementMarkingToolsCore.Drawing
{
	public class StripeLabelDrawJig : EntityJig
	{
		/// <summary>
		/// _start is the fixed anchor on the stripe and _end tracks the cursor.
		/// </summary>
		private Point3d _start, _end;
		private string _contents;
		/// <summary>
		/// These are the leader and leader-line indices, set on the first real Update and reused by
		/// SetLastVertex and SetDogleg.
		/// </summary>
		private int _index, _lineIndex;
		private bool _started;

        private ObjectId _textStyleId;
        private double _textSize;

        public StripeLabelDrawJig(ObjectId textStyleId, double textSize, string contents, Point3d start, MLeader ld)
			: base(ld)
		{
            _textStyleId = textStyleId;
            _textSize = textSize;
			_contents = contents;
			_start = start;
			// Setting _end equal to _start keeps Update from building the leader until the cursor
			// actually moves.
			_end = start;
			_started = false;
		}

		protected override SamplerStatus Sampler(JigPrompts prompts)
		{
			JigPromptPointOptions jppo = new JigPromptPointOptions();
			jppo.UserInputControls = (UserInputControls.Accept3dCoordinates | UserInputControls.AcceptMouseUpAsPoint);
			jppo.Message = "\nEnd point";
			PromptPointResult ppr = prompts.AcquirePoint(jppo);
			// An unchanged point returns NoChange before the status is checked, so the jig skips
			// redrawing.
			if (_end == ppr.Value)
			{
				return SamplerStatus.NoChange;
			}
			else if (ppr.Status == PromptStatus.OK)
			{
				_end = ppr.Value;
				return SamplerStatus.OK;
			}
			else
				return SamplerStatus.Cancel;
		}

		protected override bool Update()
		{
			MLeader ld = (MLeader)this.Entity;
			if (!_started)
			{
				// The leader is built only once the cursor is farther from the anchor than the
				// global point tolerance, so the first leader line is never degenerate.
				if (_start.DistanceTo(_end) > Tolerance.Global.EqualPoint)
				{
					// The first f the jig
					ld.ContentType = ContentType.MTextContent;
					MText mtext = new MText
					{
						Contents = _contents,
						TextStyleId = _textStyleId,
                        TextHeight = _textSize
					};

					ld.MText = mtext;

					// The returned indices are stored so later updates address the same leader
					// line.
					_index = ld.AddLeader();
					_lineIndex = ld.AddLeaderLine(_index);
					ld.AddFirstVertex(_lineIndex, _start);
					ld.AddLastVertex(_lineIndex, _end);

					_started = true;
				}
			}
			else
			{
				// The second f the jig
				ld.Visible = true;
				ld.SetLastVertex(_lineIndex, _end);
			}

			if (_started)
			{
				Vector3d dogleg;
				// The dogleg points +X when the end is right of or level with the anchor,
				// otherwise -X; for example, start X 10 and end X 5 give (-1, 0, 0).
				dogleg = new Vector3d((_end.X >= _start.X ? 1 : -1), 0, 0);
				ld.SetDogleg(_index, dogleg);
			}

			// Always reports that the entity changed, so the jig redraws after every update.
			return true;
		}

        /// <summary>
        /// Checks the leader style, then the text style, then the layer: each setting must be
        /// non-empty and exist in the drawing. The first failure shows an error box and returns
        /// false. Each lookup uses its own lock and read-only transaction, which is disposed
        /// without a commit.
        /// </summary>
        private static bool HasValidParameters()
        {
            if (String.IsNullOrEmpty(Settings.Default.userLabelDimensionStyle))
            {
                System.Windows.Forms.MessageBox.Show("You must first select a leader style.", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }

            using (Active.Document.LockDocument())
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    DBDictionary mlstyles = (DBDictionary)trans.GetObject(Active.Database.MLeaderStyleDictionaryId, OpenMode.ForRead);
                    if (!mlstyles.Contains(Settings.Default.userLabelDimensionStyle))
                    {
                        System.Windows.Forms.MessageBox.Show(String.Format("Leader style {0} is not defined.", Settings.Default.userLabelDimensionStyle), "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        return false;
                    }
                }
            }


            if (String.IsNullOrEmpty(Settings.Default.userLabelTextStyle))
            {
                System.Windows.Forms.MessageBox.Show("You must first select a font style.", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }

            using (Active.Document.LockDocument())
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    TextStyleTable tst =
                        (TextStyleTable)
                        trans.GetObject(Active.Database.TextStyleTableId, OpenMode.ForRead);
                    if (!tst.Has(Settings.Default.userLabelTextStyle))
                    {
                        System.Windows.Forms.MessageBox.Show(String.Format("Font style {0} is not defined.", Settings.Default.userLabelTextStyle), "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        return false;
                    }
                }
            }

            if (String.IsNullOrEmpty(Settings.Default.userLabelLevelName))
            {
                System.Windows.Forms.MessageBox.Show("You must first select a layer.", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }

            using (Active.Document.LockDocument())
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    LayerTable lts =
                        (LayerTable)
                        trans.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                    if (!lts.Has(Settings.Default.userLabelLevelName))
                    {
                        System.Windows.Forms.MessageBox.Show(String.Format("Layer {0} is not defined.", Settings.Default.userLabelLevelName), "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        return false;
                    }
                }
            }

            return true;
        }

		[CommandMethod("PAVEMENTMARKINGLABELJIG")]
		public static void RunPavementMarkingLabelJig()
		{
            // Returns before anything is selected or created if any setting is missing or
            // undefined.
            if (!HasValidParameters()) return;

            Document doc = Active.Document;
			Editor ed = doc.Editor;
            Database db = Active.Database;

			using (doc.LockDocument())
			{
				using (Transaction tr = db.TransactionManager.StartTransaction())
				{
                    // Returns null when nothing usable is picked; the handler also records the
                    // picked point used below.
                    var se = PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.GetEntity(doc,tr,"Select a stripe.");
                    if (se == null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        return;
                    }
                    string message = se.Message;
				    Curve curve = (Curve) se.SelectedObject;
                    if (curve == null)
				    {
                        Active.InfoMessage("Selected entity could not be converted to curve.");
                        return;
                    }
                    // The marking entity is built from the curve's ObjectId, and its IsValid
                    // decides whether the curve counts as a stripe.
                    PavmentMarkingEntity entity = new PavmentMarkingEntity(curve.Id);
                    if (!entity.IsValid)
                    {
                        Active.InfoMessage("Selected entity was not a stripe.");
                        return;
                    }
					curve.Highlight();
					// Passing false keeps the projection on the curve itself rather than its
					// extension; this point becomes the leader's anchor.
					Point3d p = curve.GetClosestPointTo(PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.PickedPoint, false);

                    // If the configured style is not found, these defaults remain: the database's
                    // current text style and a text size of 0.
                    ObjectId textStyleId = db.Textstyle;
                    double textSize = 0;
                    if (!String.IsNullOrEmpty(Settings.Default.userLabelTextStyle))
					{
						TextStyleTable tst = (TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead);
						if (tst.Has(Settings.Default.userLabelTextStyle))
						{
                            textStyleId = tst[Settings.Default.userLabelTextStyle];
                            TextStyleTableRecord tstr = (TextStyleTableRecord)tr.GetObject(textStyleId, OpenMode.ForRead);
                            // The text height is taken from the style record's TextSize.
                            textSize = tstr.TextSize;
						}
					}

					BlockTable bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead, false);
					// CurrentSpaceId places the leader in whichever space is active, model or a
					// layout.
					BlockTableRecord btr = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite, false);

                    // The leader stays hidden until Update has given it geometry.
                    MLeader ld = new MLeader() { Visible = false };

					if (!String.IsNullOrEmpty(Settings.Default.userLabelDimensionStyle))
					{
                        DBDictionary mlstyles = (DBDictionary)tr.GetObject(db.MLeaderStyleDictionaryId, OpenMode.ForRead);
                        if (mlstyles.Contains(Settings.Default.userLabelDimensionStyle))
							ld.MLeaderStyle = mlstyles.GetAt(Settings.Default.userLabelDimensionStyle);
					}

                    if (!String.IsNullOrEmpty(Settings.Default.userLabelLevelName))
					{
						LayerTable lt =
							(LayerTable)
							tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
						if (lt.Has(Settings.Default.userLabelLevelName))
                            ld.Layer = Settings.Default.userLabelLevelName;
					}

                    // The label is the width and color separated by one space; for example, width
                    // 4 and color White give "4 White".
                    string contents = string.Format("{0} {1}",entity.Width,entity.Color);

                    StripeLabelDrawJig jig = new StripeLabelDrawJig(textStyleId, textSize, contents, p, ld);

					// The leader is added to the database before dragging so the jig edits a
					// resident entity. If the drag is cancelled, disposing the uncommitted
					// transaction removes it.
					btr.AppendEntity(ld);
					tr.AddNewlyCreatedDBObject(ld, true);

					PromptResult pr = ed.Drag(jig);

					// Any result other than OK leaves the transaction uncommitted, so the leader
					// and the highlighting are discarded.
					if (pr.Status == PromptStatus.OK)
						tr.Commit();
				}
			}
		}
	}
}
