using System.Xml;

namespace BRIVABEX.SheetInfo.Methods
{
    //------------------------------------------------------------------------------------------
    //		This class is the main data model...Since each individual class will have their own
    //	properties and methods we need the classes to work together seamlessly and dynamically.
    //	To do this we start off with a Process class that serves as a custom kind of application
    //	class, containing reference to all the custom classes; below are all the defined classes.
    //
    //		Since we're working within Windows applications framework you can think of all the
    //	methods below as backend/under the hood methods that don't have a front	end interface.
    //
    //------------------------------------------------------------------------------------------
    internal class Process
    {
        //------------------------------------------------------------------------------------------
        //		References to the process data models for this session.
        //------------------------------------------------------------------------------------------
        internal Application App;							//	Application environment staging/data model
        /// <summary>
        /// Startup holds the list of files to process. Renumbering.Initialize adds every File entry
        /// from the renumbering document to it.
        /// </summary>
        internal _Process.CMBATCH_STARTUP CMBATCH_STARTUP;	//	CMBatch Startup Instructions
        internal _Process.CMBATCH_PROCESS CMBATCH_PROCESS;	//	CMBatch Process
        internal _Process.CMBATCH_FINISH CMBATCH_FINISH;	//	CMBatch Finish Instructions
        /// <summary>
        /// Doc stays null until Initialize finds the renumbering file. Until then,
        /// ApplyRenumberingChanges returns "" without doing anything.
        /// </summary>
        internal _Process.Renumbering Renumbering;			//	Data model supporting automated renumbering
        internal _Process.SingleDesignFileIndex SingleDesignFileIndex;	//	Data model for a single design file index
        internal XmlNode LogNode;							//	XML node representing active log entry level...
        internal bool LaunchedFromCMBatch;	//	speaks for itself...
        internal bool UseExistingIndex;		//	speaks for itself...

        //------------------------------------------------------------------------------------------
        //		Class references are instantiated after setting data model session default values.
        //------------------------------------------------------------------------------------------
        internal Process(Application app)
        {
            // Every sub-model gets only the Application, never this Process, so they reach each
            // other through App.Process. That link works only after this constructor has returned.
            this.App = app;												//	stage data model reference...
            CMBATCH_STARTUP = new _Process.CMBATCH_STARTUP(app);		//	stage CMBATCH_STARTUP...
            CMBATCH_PROCESS = new _Process.CMBATCH_PROCESS(app);		//	stage CMBATCH_PROCESS...
            CMBATCH_FINISH = new _Process.CMBATCH_FINISH(app);			//	stage CMBATCH_FINISH...
            this.Renumbering			= new _Process.Renumbering(app);			//	stage Renumbering...
            SingleDesignFileIndex = new _Process.SingleDesignFileIndex(app);	//	stage SingleDesignFileIndex...
        }//	---------------------------------------------------- END of Process constructor -----	
    }//	------------------------------------------------------------- END of Process class -----	
}//	---------------------------------------------------------------- END of CM.SheetInfo.Methods namespace -----	
