/*
 * Gathers the batch startup, process, finish, renumbering and single-design-file-index handlers,
 * each built from the Application passed to the constructor. It also holds a log XML node and
 * three boolean flags, which other code sets and reads.
 */
using BRIVABEX.SheetInfo.Methods._Process;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods
{
	class Process
	{
		internal Application App;
		internal CMBATCH_STARTUP CMBATCH_STARTUP;
		internal CMBATCH_PROCESS CMBATCH_PROCESS;
		internal CMBATCH_FINISH CMBATCH_FINISH;
		internal _Process.Renumbering Renumbering;
		internal SingleDesignFileIndex SingleDesignFileIndex;

		internal System.Xml.XmlNode LogNode;

		internal bool LaunchedFromCMBatch;
		internal bool UseExistingIndex;
		internal bool StartedByLandscape;

		internal Process(Application app)
		{
			App = app;
			CMBATCH_STARTUP = new CMBATCH_STARTUP(app);
			CMBATCH_PROCESS = new CMBATCH_PROCESS(app);
			CMBATCH_FINISH = new CMBATCH_FINISH(app);
			Renumbering = new _Process.Renumbering(app);
			SingleDesignFileIndex = new SingleDesignFileIndex(app);
		}
	}
}
