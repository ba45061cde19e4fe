using System;

using CALRAVEL.Exceptions;
using CALRAVEL.Metabase;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Vars;
using CALRAVEL.Vars.Internal;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	/// <summary>
	/// Classe Generica che contiene tutti i device HTTP del driver
	/// </summary>
	class DevicesSM1H : CALRAVEL.Nodes.Devices.Devices
	{
		/// <summary>
		/// Adds a variable to the device at its address, creating that device first when none
		/// exists.
		/// </summary>
		public override CALRAVEL.Nodes.Devices.Device Add(ref VarAddress TheVarAddress)
		{
			return Add(ref TheVarAddress, null);
		}
		public override CALRAVEL.Nodes.Devices.Device Add(ref VarAddress TheVarAddress, VarGenericParameters TheVarGenericParameters)
		{
			CALRAVEL.Nodes.Devices.Device d;

			// --------------------------------------------------------
			//
			// Devices: se il device esiste, ritorno quello esistente
			// in caso contrario aggiungo il nuovo device
			//
			// --------------------------------------------------------
			if (this.Contains(TheVarAddress.DeviceAddress))
			{
				// Ritorno il device esistente
				d = this[TheVarAddress.DeviceAddress];
			}
			else
			{
				// A model string that cannot be parsed becomes DM_UNKNOWN and gets the generic
				// device; only a parsed value outside the listed cases throws.
				switch (ZabutLegacy.Adranon.SafeTo.ToEnumItem(TheVarAddress.DeviceModel, DEVICE_MODEL_SM1H.DM_UNKNOWN))
				{

					case DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_HIGH_PRIORITY:
						d = new DeviceSM1HGenericHTTPDeviceHighPriority();
						break;
					case DEVICE_MODEL_SM1H.DM_UNKNOWN:
					case DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE:
						d = new DeviceSM1HGenericHTTPDevice();
						break;
					case DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_SYNCHRO:
						d = new DeviceSM1HGenericHTTPDeviceSynchro();
						break;
					default:
						throw new CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERROR_DM_WRONG_DEVICE_MODEL);
				}

				// Init must run before the device joins the collection so it is fully configured
				// when other code finds it.
				d.Init(this, TheVarAddress);

				// Aggiungo il device alla collezione
				this.Add(d);

			}


			// --------------------------------------------------------
			//
			// Vars: se ho dei parametri per la variabile, configuro
			// la variabile, in caso contrario no (nel caso di variabili
			// di sistema per esempio).
			// Si presuppone che se non ho dei parametri per la variabile
			// non devo aggiungerla (supportata in datalogger per esempio)
			// anche se questo viene deciso dal driver e quindi in altre
			// applicazioni quel controllo potrebbe mancare!
			//
			// --------------------------------------------------------
			if (TheVarGenericParameters != null)
			{
				// Configuro la variabile
				VarConfig vc = new VarConfig();

				// Configuro il protocollo di comunicazione utilizzato per comunicare con il device:
				// protocol configuration: imposto la modalità "Short" perchè la legge viene inviata in modalità "breve"
				ProtocolConfig pc = base.Parent.Driver.DefaultShortOperation;

				// configurazione di protocollo lunga (non utilizzata)
				ProtocolConfig pc_big = base.Parent.Driver.DefaultLongOperation;

				// Configuro la variabile
				vc.DataloggerSupported = true;

				// Associo al corrente VarAddress la configurazione della variabile
				TheVarAddress.VarConfig = vc;

				// Configuro il parametro var "TheVarAddress.EnumID":
				// ad ogni variabile viene associato un "numero progressivo" (enum id), facilitando l'associazione di variabili con direzioni d'ingresso e uscita verso il driver
				TheVarAddress.EnumID = d.Vars.Count;

				// Aggiungo la variabile e ottengo l'istanza al volo
				Var v;
				v = d.Vars.Add(d, TheVarAddress);

				// in this case we map just the "short" configuration, since we have no other operational way for our devices
				v.ProtocolConfig.GetValuesFrom(pc);

				// --------------------------------------------------------
				//
				// Assegno il comportamento della variabile:
				// specifico il comportamento della variabile rispetto al
				// valore restituito dal driver (le variabili possono essere
				// costanti e non cambiare mai, oppure possono cambiare in
				// continuazione o ancora fare cose strane...)
				//
				// Parametri:
				//	 VAR_VALUE_BEHAVIOUR_MODE_NORMAL = 1				// valore della variabile scambiato normalmente con il device
				//	+VAR_VALUE_BEHAVIOUR_MODE_UPDATE_ONCE = 2			// variabile che viene aggiornata soltanto una volta
				//	+VAR_VALUE_BEHAVIOUR_MODE_UPDATE_INTERVAL = 4		// variabile che viene aggiornata ad intervalli regolari
				//	+VAR_VALUE_BEHAVIOUR_ACCESS_READONLY = 8			// variabile configurata in sola lettura: non può essere scritta
				//	+VAR_VALUE_BEHAVIOUR_ACCESS_WRITEONLY = 16			// variabile configurata in sola scrittura: non può essere letta
				//	+VAR_VALUE_BEHAVIOUR_ACCESS_READWRITE = 32			// variabile configurata in lettura/scrittura: può essere letta e scritta senza alcuna restrizione
				//
				// --------------------------------------------------------
				((iVarToDriver)v).SetVarValueBehaviour(
					VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_MODE_NORMAL |
					VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_ACCESS_READONLY |
					VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_ACCESS_READWRITE);
			}


			// Ritorno il device
			return d;
		}

		/// <summary>
		/// Init
		/// </summary>
		/// <param name="TheParent"></param>
		public override void Init(CALRAVEL.Nodes.Node TheParent)
		{
			this.InitBase(TheParent);
		}
	}
}
