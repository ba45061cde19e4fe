' Handles product activation for one installed product. It derives a password tied to this Windows
' installation from the ProductID value. It builds and decodes length-prefixed activation keys
' through cCrypto, and keeps serial, key, name and company under the product's registry subkey.
' AttivaProdotto runs a dialog wizard, a small state machine, that gets a key from a SOAP service
' or from manual entry. It checks the key with ControllaAttivazione(serial, key) and writes it
' through the Set...ToReg methods. The m-prefixed fields carry state between calls, so SoftwareKey
' (the subkey name) and ProdName must be set before any registry or service call. Most failures
' store a message in mExMessage instead of throwing.
Imports System.ServiceModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Imports ClassiBase

''' <summary>
''' UpdateLanguage replaces the default Italian messages and keeps the cLanguage, which is then
''' passed to every dialog the wizard opens.
''' </summary>
Public Class cAttivazione
	Implements ILanguage

	''' <summary>
	''' Result of the parameterless ControllaAttivazione. The two trial values occur only when no
	''' ActKey is stored, and they mirror the True or False result of
	''' ucAttivazioneTemporanea.ControllaProva. SA_ACT needs a stored key that decodes and matches.
	''' SA_NO covers everything else, including a missing serial.
	''' </summary>
	Enum STATO_ATTIVAZIONE
		SA_TRIAL_ACT
		SA_TRIAL_NO
		SA_ACT
		SA_NO
	End Enum

	''' <summary>
	''' States of the AttivaProdotto loop. The normal path is SP_INIZIO, SP_SCELTA, SP_SERIALKEY,
	''' SP_DATIREG, then SP_FINE online or SP_INSKEY for manual entry. A dialog closed with Yes
	''' moves back one state, and any other close ends the wizard.
	''' </summary>
	Private Enum STATO_PROCEDURA
		SP_INIZIO
		SP_SERIALKEY
		SP_DATIREG
		SP_INSKEY
		SP_SCELTA
		SP_FINE
	End Enum


	Private mSerialKey As String
	Private mSoftwareKey As String
	Private mProdName As String
	Private mActKey As String
	Private mActPassword As String
	''' <summary>
	''' Starts as an empty string because the wizard splits it on ";" and "+". When no check has
	''' succeeded, it must still be a string rather than Nothing.
	''' </summary>
	Private mLicenza As String = ""
	Private mNome As String
	Private mAzienda As String
	''' <summary>
	''' Passed to ControllaProva to count trial days, and sent to the registration program as
	''' DateTime.ToBinary text.
	''' </summary>
	Private mInstallTime As DateTime
	''' <summary>
	''' Last error text. Lookups that find no value store one of the mChNNonTr messages here;
	''' exceptions store their own message.
	''' </summary>
	Private mExMessage As String

	Private MyInfo As fInfoAttivazione
	Private MyScelta As fSceltaAttivazione
	Private MySK As fSerialKey
	Private MyDA As fDatiAzienda
	Private MyIns As fInsChiaveAttivazione
	Private MyFine As fFine
	Private MyFT As fAttivazioneTemporanea

	''' <summary>
	''' Passed to fInsChiaveAttivazione. It is True for the first manual attempt, set back to True
	''' whenever SP_DATIREG hands over to manual entry, and False after a rejected key.
	''' </summary>
	Private mTent As Boolean = True
	''' <summary>
	''' Survives going back to SP_SCELTA, so the choice dialog reopens with the last mode.
	''' MA_INTERNET selects the online branch in SP_DATIREG.
	''' </summary>
	Private MyModo As fSceltaAttivazione.MODO_ATT = fSceltaAttivazione.MODO_ATT.MA_INTERNET


	Private mLang As cLanguage

	''' <summary>
	''' The number in each name matches the lookup that failed: 1 ProductID, 2 SerialKey, 3 ActKey,
	''' 4 Name, 5 Company. UpdateLanguage may replace all of these messages.
	''' </summary>
	Private mCh1NonTr As String = "Chiave di registro 1 non trovata!"
	Private mCh2NonTr As String = "Chiave di registro 2 non trovata!"
	Private mCh3NonTr As String = "Chiave di registro 3 non trovata!"
	Private mCh4NonTr As String = "Chiave di registro 4 non trovata!"
	Private mCh5NonTr As String = "Chiave di registro 5 non trovata!"
	Private mErrConn As String = "L'applicazione non riesce a connettersi al sito www.supporto-attivazione.example. Assicurarsi che questo computer abbia accesso ad internet, altrimenti contattare il servizio assistenza Fabrikam."
	Private mMsgBoxCap As String = "Attivazione Prodotto"
	Private mErrReg As String = "Errore nella scrittura dei registri"

	''' <summary>
	''' Current wizard state. AttivaProdotto resets it to SP_INIZIO on every call.
	''' </summary>
	Private mStatoAtt As STATO_PROCEDURA = STATO_PROCEDURA.SP_INIZIO

#Region "Getter & Setter"

	Public Property InstallTime As DateTime
		Get
			Return mInstallTime
		End Get
		Set(value As DateTime)
			mInstallTime = value
		End Set
	End Property

	Public Property SerialKey As String
		Get
			Return mSerialKey
		End Get
		Set(value As String)
			mSerialKey = value
		End Set
	End Property

	Public Property SoftwareKey As String
		Get
			Return mSoftwareKey
		End Get
		Set(value As String)
			mSoftwareKey = value
		End Set
	End Property

	Public Property ProdName As String
		Get
			Return mProdName
		End Get
		Set(value As String)
			mProdName = value
		End Set
	End Property

	Public Property ActKey As String
		Get
			Return mActKey
		End Get
		Set(value As String)
			mActKey = value
		End Set
	End Property

	Public Property Licenza As String
		Get
			Return mLicenza
		End Get
		Set(value As String)
			mLicenza = value
		End Set
	End Property

	Public ReadOnly Property ExMessage As String
		Get
			Return mExMessage
		End Get
	End Property

#End Region

#Region "Funzioni Private"

	''' <summary>
	''' Pads a length on the left with zeros to four characters, for example "7" becomes "0007".
	''' Longer strings come back unchanged, so the four-character length fields assume each key part
	''' is shorter than 10000 characters.
	''' </summary>
	Private Function FourChar(s As String) As String
		Select Case s.Length
			Case 0
				Return "0000"
			Case 1
				Return "000" + s
			Case 2
				Return "00" + s
			Case 3
				Return "0" + s
			Case Else
				Return s
		End Select
	End Function

#End Region

#Region "API Funzioni"

	''' <summary>
	''' The password is tied to this Windows installation: cCrypto encrypts the ProductID, and only
	''' the first and last ten characters are kept and upper-cased. The result is also stored in
	''' mActPassword. When ProductID is absent, mActPassword keeps its earlier value. A missing
	''' intermediate key makes OpenSubKey return Nothing, and the chained call then throws. That
	''' exception lands in the Catch, so the message is the exception text rather than mCh1NonTr.
	''' </summary>
	Public Function GeneraPasswordAttivazione() As String
		Dim iID As Object
		Dim iCrypto As cCrypto
		Dim sPass As String = ""

		GeneraPasswordAttivazione = ""
		Try
			iID = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows NT").OpenSubKey("CurrentVersion").GetValue("ProductID")
			If (iID Is Nothing) Then
				' Windows non trovato
				mExMessage = mCh1NonTr
				Exit Function
			Else
				iCrypto = New cCrypto("CRYPTO_KEY_PLACEHOLDER")
				sPass = iCrypto.EncryptData(iID.ToString)
				' For a 24-character ciphertext this keeps indexes 0 to 9 and 14 to 23, giving 20
				' characters. A ciphertext shorter than 10 characters throws, and the Catch
				' returns "".
				sPass = sPass.Substring(0, 10) + sPass.Substring(sPass.Length - 10, 10)
				GeneraPasswordAttivazione = sPass
				GeneraPasswordAttivazione = GeneraPasswordAttivazione.ToUpper()
				mActPassword = GeneraPasswordAttivazione
			End If
		Catch ex As Exception
			mExMessage = ex.Message
			GeneraPasswordAttivazione = ""
			mActPassword = ""
		End Try
	End Function

	''' <summary>
	''' ActKey is read first, so a missing key means trial mode even when a serial is stored. In
	''' that case mLicenza is set to the trial text and the remaining days are ignored. Only with
	''' both values present does the full decode-and-compare run. The Get calls also refresh mActKey
	''' and mSerialKey as a side effect.
	''' </summary>
	Public Function ControllaAttivazione() As STATO_ATTIVAZIONE

		If GetActKeyFromReg() = False Then
			' Manca la chiave di attivazione! Intervenire sul sorgente!
			mLicenza = "TRIAL 30 DAYS"
			Dim iDaysLeft As Integer = -1
			If ucAttivazioneTemporanea.ControllaProva(mInstallTime, iDaysLeft) Then
				ControllaAttivazione = STATO_ATTIVAZIONE.SA_TRIAL_ACT
			Else
				ControllaAttivazione = STATO_ATTIVAZIONE.SA_TRIAL_NO
			End If
			Exit Function
		End If

		If GetSerialKeyFromReg() = False Then
			' Manca il serial key! Intervenire sul sorgente!
			ControllaAttivazione = STATO_ATTIVAZIONE.SA_NO
			Exit Function
		End If

		' Abbiamo tutto quello che serve
		If ControllaAttivazione(mSerialKey, mActKey) Then
			ControllaAttivazione = STATO_ATTIVAZIONE.SA_ACT
			Exit Function
		End If

		ControllaAttivazione = STATO_ATTIVAZIONE.SA_NO
	End Function

	''' <summary>
	''' Scans every value under the key that GetRK finds, treating each value as a separately stored
	''' key. A value matches when it decodes, its serial equals iSerialKey, and its product equals
	''' mProdName or is the "OLD" marker of a three-field key. No machine password is compared here.
	''' Values that throw during decoding are skipped.
	''' </summary>
	Public Function ControllaAttivazioneInstrument(iSerialKey As String) As STATO_ATTIVAZIONE
		Dim rk As Microsoft.Win32.RegistryKey
		rk = GetRK()
		If rk Is Nothing Then
			ControllaAttivazioneInstrument = STATO_ATTIVAZIONE.SA_NO
			Exit Function
		End If

		Dim ss() As String = rk.GetValueNames()
		If ss.Length <= 0 Then
			ControllaAttivazioneInstrument = STATO_ATTIVAZIONE.SA_NO
			Exit Function
		End If

		' Decodifica Chiavi
		Dim sSerialKey As String = ""
		Dim sActPass As String = ""
		Dim sProd As String = ""
		Dim sVers As String = ""

		For i = 0 To ss.Length - 1
			Dim sActKey As String = rk.GetValue(ss(i)).ToString
			' Decodifica Chiavi
			Try
				' And and AndAlso share one precedence level and associate left. The serial
				' comparison therefore runs even when decoding fails, but the whole test is still
				' False then.
				If (DecodificaChiaveAttivazione(sSerialKey, sActPass, sProd, sVers, sActKey) AndAlso
						((sProd = mProdName) Or (sProd = "OLD")) _
						And (sSerialKey = iSerialKey)) Then
					Return STATO_ATTIVAZIONE.SA_ACT
				End If
			Catch ex As Exception

			End Try

		Next

		Return STATO_ATTIVAZIONE.SA_NO
	End Function

	''' <summary>
	''' Regenerates the machine password first. It then accepts the key only if the decoded serial
	''' equals iSerialKey and the decoded password equals the current one. An empty current
	''' password, meaning generation failed, skips the password comparison. On success mLicenza and
	''' mProdName take the decoded values. A three-field key therefore sets mProdName to "OLD".
	''' </summary>
	Public Function ControllaAttivazione(iSerialKey As String, iActKey As String) As Boolean
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		Dim sActPass As String
		Dim sActSerialKey As String
		Dim sActPass2 As String
		Dim sLicence As String
		Dim sProdName As String

		' Inizializzazione
		ControllaAttivazione = False
		sActPass = ""
		sActSerialKey = ""
		sActPass2 = ""
		sLicence = ""
		sProdName = ""

		Try

			sActPass = GeneraPasswordAttivazione()

			' These empty checks come after GeneraPasswordAttivazione, so mActPassword is
			' refreshed even when the call returns False.
			If iSerialKey = "" Then
				Exit Function
			End If

			If iActKey = "" Then
				Exit Function
			End If

			If (DecodificaChiaveAttivazione(sActSerialKey, sActPass2, sProdName, sLicence, iActKey) AndAlso
						   (sActPass2 = sActPass Or sActPass = "") And (sActSerialKey = iSerialKey)) Then
				ControllaAttivazione = True
				mLicenza = sLicence
				mProdName = sProdName
				Exit Function
			End If

		Catch ex As Exception
			mExMessage = ex.Message
			ControllaAttivazione = False
		End Try

	End Function

	''' <summary>
	''' Short form: the ciphertext of serial plus password, cut to 20 upper-case characters in the
	''' same way as the machine password. The result is not in the length-prefixed layout that
	''' DecodificaChiaveAttivazione parses.
	''' </summary>
	Public Function GeneraChiaveAttivazione(iSerialKey As String, iActPassword As String) As String
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		Dim sActivation As String = ""
		GeneraChiaveAttivazione = ""
		Try
			sActivation = iCrypto.EncryptData(iSerialKey + iActPassword)
			sActivation = sActivation.Substring(0, 10) + sActivation.Substring(sActivation.Length - 10, 10)
			sActivation = sActivation.ToUpper()
			GeneraChiaveAttivazione = sActivation
		Catch ex As Exception
			mExMessage = ex.Message
			GeneraChiaveAttivazione = ""
		End Try
	End Function

	''' <summary>
	''' Three-field layout, with a length prefix before each part. Serial "AB12", password "XY" and
	''' version "1.0" give the plaintext "0004AB120002XY00031.0", which is then encrypted.
	''' </summary>
	Public Function GeneraChiaveAttivazione(iSerialKey As String, iActPassword As String, iVersion As String) As String
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		GeneraChiaveAttivazione = ""
		Try
			GeneraChiaveAttivazione = iCrypto.EncryptData(FourChar(iSerialKey.Length.ToString) + iSerialKey +
													  FourChar(iActPassword.Length.ToString) + iActPassword +
													  FourChar(iVersion.Length.ToString) + iVersion)
		Catch ex As Exception
			mExMessage = ex.Message
			GeneraChiaveAttivazione = ""
		End Try
	End Function

	''' <summary>
	''' Four-field layout, with the product placed between password and version. Keys made by the
	''' three-field overload are still read by the five-argument decoder, which marks them with
	''' product "OLD".
	''' </summary>
	Public Function GeneraChiaveAttivazione(iSerialKey As String, iActPassword As String, iProd As String, iVersion As String) As String
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		GeneraChiaveAttivazione = ""
		Try
			GeneraChiaveAttivazione = iCrypto.EncryptData(FourChar(iSerialKey.Length.ToString) + iSerialKey +
													  FourChar(iActPassword.Length.ToString) + iActPassword +
													  FourChar(iProd.Length.ToString) + iProd +
													  FourChar(iVersion.Length.ToString) + iVersion)
		Catch ex As Exception
			mExMessage = ex.Message
			GeneraChiaveAttivazione = ""
		End Try
	End Function

	''' <summary>
	''' Walks the plaintext by reading a four-digit length and then that many characters. For
	''' "0004AB120002XY00031.0": Len1=4 gives serial "AB12" at index 4, Len2=2 gives "XY" at 12, and
	''' Len3=3 gives "1.0" at 18. Trailing text is ignored. A non-numeric length or a short string
	''' throws, and the method returns False. Outputs assigned before the failure keep their new
	''' values.
	''' </summary>
	Public Function DecodificaChiaveAttivazione(ByRef iSerialKey As String, ByRef iActPassword As String, ByRef iVersion As String, iActKey As String) As Boolean
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		Dim sDecr As String = ""
		DecodificaChiaveAttivazione = True
		Try
			sDecr = iCrypto.DecryptData(iActKey)
			Dim Len1, Len2, Len3 As Integer
			Len1 = CInt(sDecr.Substring(0, 4))
			iSerialKey = sDecr.Substring(4, Len1)
			Len2 = CInt(sDecr.Substring(4 + Len1, 4))
			iActPassword = sDecr.Substring(8 + Len1, Len2)
			Len3 = CInt(sDecr.Substring(8 + Len1 + Len2, 4))
			iVersion = sDecr.Substring(12 + Len1 + Len2, Len3)
			Return True
		Catch ex As Exception
			mExMessage = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Tries the four-field layout first, and on failure reparses the part after the password as a
	''' single version field. Continuing the example from the three-field decoder, the product reads
	''' "1.0", then Substring(21, 4) runs past the 21-character plaintext and throws. The fallback
	''' sets version "1.0" and product "OLD". If the fallback also fails, the outer Catch returns
	''' False.
	''' </summary>
	Public Function DecodificaChiaveAttivazione(ByRef iSerialKey As String, ByRef iActPassword As String, ByRef iProd As String, ByRef iVersion As String, iActKey As String) As Boolean
		Dim iCrypto As New cCrypto("CRYPTO_KEY_PLACEHOLDER")
		Dim sDecr As String = ""
		DecodificaChiaveAttivazione = True
		Try
			sDecr = iCrypto.DecryptData(iActKey)
			Dim Len1 As Integer
			Dim Len2 As Integer
			Len1 = CInt(sDecr.Substring(0, 4))
			iSerialKey = sDecr.Substring(4, Len1)
			Len2 = CInt(sDecr.Substring(4 + Len1, 4))
			iActPassword = sDecr.Substring(8 + Len1, Len2)
			Try
				Dim Len3 As Integer
				Dim Len4 As Integer
				Len3 = CInt(sDecr.Substring(8 + Len1 + Len2, 4))
				iProd = sDecr.Substring(12 + Len1 + Len2, Len3)
				Len4 = CInt(sDecr.Substring(12 + Len1 + Len2 + Len3, 4))
				iVersion = sDecr.Substring(16 + Len1 + Len2 + Len3, Len4)
			Catch ex2 As Exception
				Dim Len3 As Integer
				Len3 = CInt(sDecr.Substring(8 + Len1 + Len2, 4))
				iVersion = sDecr.Substring(12 + Len1 + Len2, Len3)
				iProd = "OLD"
			End Try

			Return True
		Catch ex As Exception
			mExMessage = ex.Message
			Return False
		End Try
	End Function

#End Region

#Region "Register Keys"

	''' <summary>
	''' Reads the product key first under the plain Software path, then under Wow6432Node. A missing
	''' step makes the chained OpenSubKey throw, which the Catch blocks turn into Nothing. When both
	''' keys exist, the Wow6432Node one wins only if it holds a SerialKey value. Keys come from
	''' OpenSubKey, so they are read-only, and writers use SetRK. Returns Nothing when neither key
	''' exists. Callers then throw on GetValue and report the exception text.
	''' </summary>
	Private Function GetRK() As Microsoft.Win32.RegistryKey
		Dim _rk As Microsoft.Win32.RegistryKey = Nothing
		' Prima provo a leggere la 32bit
		Try
			_rk = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey(mSoftwareKey)

		Catch ex As Exception
			_rk = Nothing
		End Try

		If _rk Is Nothing Then
			' Se _rk è nothing provo a leggere la 64bit
			Try
				_rk = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node").OpenSubKey("Ralravik").OpenSubKey(mSoftwareKey)
			Catch ex As Exception

			End Try
		Else
			' Se trovo un progetto a 32bit provo a leggere la 64bit
			Dim _rk1 As Microsoft.Win32.RegistryKey = Nothing
			Try
				_rk1 = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node").OpenSubKey("Ralravik").OpenSubKey(mSoftwareKey)
			Catch ex As Exception
				_rk1 = Nothing
			End Try

			' Verifico se ho trovato la chiave a 64 bit, ma con una licenza diversa
			If Not _rk1 Is Nothing Then
				If Not _rk1.GetValue("SerialKey") Is Nothing Then
					' Se troviamo qualche cosa a 64bit prendiamo quello
					_rk = _rk1
				End If
			End If

		End If


		Return _rk
	End Function

	''' <summary>
	''' Chooses where to write. The plain Software path is used only when its product key exists and
	''' has a Path value; otherwise the Wow6432Node path is used. CreateSubKey opens or creates
	''' every step writable. Because writing a SerialKey under Wow6432Node makes GetRK prefer that
	''' branch, later reads find what was written there.
	''' </summary>
	Private Function SetRK() As Microsoft.Win32.RegistryKey
		Dim _rk As Microsoft.Win32.RegistryKey
		Dim _rk32 As Microsoft.Win32.RegistryKey
		Dim is32bit As Boolean

		Try
			_rk32 = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey(mSoftwareKey)
		Catch ex As Exception
			_rk32 = Nothing
		End Try

		If _rk32 Is Nothing Then
			is32bit = True
		Else
			If _rk32.GetValue("Path") Is Nothing Then
				is32bit = True
			End If
		End If

		If is32bit Then
			_rk = My.Computer.Registry.LocalMachine.CreateSubKey("Software").CreateSubKey("Wow6432Node").CreateSubKey("Ralravik").CreateSubKey(mSoftwareKey)
		Else
			_rk = My.Computer.Registry.LocalMachine.CreateSubKey("Software").CreateSubKey("Ralravik").CreateSubKey(mSoftwareKey)
		End If

		Return _rk
	End Function

	''' <summary>
	''' Unlike SetRK, this looks only at the fixed subkey under Software, not at the product key or
	''' its Path value. The plain path is used whenever that subkey exists.
	''' </summary>
	Private Function SetRKInstrument() As Microsoft.Win32.RegistryKey
		Dim _rk As Microsoft.Win32.RegistryKey
		Dim _rk32 As Microsoft.Win32.RegistryKey
		Dim is32bit As Boolean

		Try
			_rk32 = My.Computer.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik")
		Catch ex As Exception
			_rk32 = Nothing
		End Try

		If _rk32 Is Nothing Then
			is32bit = True
		End If

		If is32bit Then
			_rk = My.Computer.Registry.LocalMachine.CreateSubKey("Software").CreateSubKey("Wow6432Node").CreateSubKey("Ralravik").CreateSubKey(mSoftwareKey)
		Else
			_rk = My.Computer.Registry.LocalMachine.CreateSubKey("Software").CreateSubKey("Ralravik").CreateSubKey(mSoftwareKey)
		End If

		Return _rk
	End Function

	''' <summary>
	''' Fills mSerialKey from the SerialKey value. A missing value gives mCh2NonTr, and a missing
	''' key gives the exception message.
	''' </summary>
	Public Function GetSerialKeyFromReg() As Boolean
		GetSerialKeyFromReg = False

		Try

			Dim iSK As Object
			iSK = GetRK().GetValue("SerialKey")
			If iSK Is Nothing Then
				' SerialKey non trovato
				mExMessage = mCh2NonTr
				Exit Function
			Else
				mSerialKey = iSK.ToString
				Return True
			End If

		Catch ex As Exception
			mExMessage = ex.Message
			GetSerialKeyFromReg = False
		End Try


	End Function

	''' <summary>
	''' Same pattern for ActKey into mActKey. ControllaAttivazione reads a False result as trial
	''' mode.
	''' </summary>
	Public Function GetActKeyFromReg() As Boolean
		GetActKeyFromReg = False

		Try

			Dim iAK As Object
			iAK = GetRK().GetValue("ActKey")
			If iAK Is Nothing Then
				' ActKey non trovato
				mExMessage = mCh3NonTr
				Exit Function
			Else
				mActKey = iAK.ToString
				Return True
			End If

		Catch ex As Exception
			mExMessage = ex.Message
			GetActKeyFromReg = False
		End Try


	End Function

	''' <summary>
	''' Same pattern for the Name value into mNome. The wizard calls it only when a valid activation
	''' exists and the run is not for an instrument.
	''' </summary>
	Public Function GetNameFromReg() As Boolean
		GetNameFromReg = False

		Try

			Dim iNm As Object
			iNm = GetRK().GetValue("Name")
			If iNm Is Nothing Then
				' Name non trovato
				mExMessage = mCh4NonTr
				Exit Function
			Else
				mNome = iNm.ToString
				Return True
			End If

		Catch ex As Exception
			mExMessage = ex.Message
			GetNameFromReg = False
		End Try


	End Function

	''' <summary>
	''' Same pattern for the Company value into mAzienda, under the same conditions as
	''' GetNameFromReg.
	''' </summary>
	Public Function GetAziendaFromReg() As Boolean
		GetAziendaFromReg = False

		Try

			Dim iA As Object
			iA = GetRK().GetValue("Company")
			If iA Is Nothing Then
				' Company non trovato
				mExMessage = mCh5NonTr
				Exit Function
			Else
				mAzienda = iA.ToString
				Return True
			End If

		Catch ex As Exception
			mExMessage = ex.Message
			GetAziendaFromReg = False
		End Try


	End Function

	''' <summary>
	''' Writes mSerialKey as REG_SZ through SetRK. Any failure, including denied access or a Nothing
	''' value, returns False with the message stored.
	''' </summary>
	Public Function SetSerialKeyToReg() As Boolean
		SetSerialKeyToReg = False

		Try
			SetRK().SetValue("SerialKey", mSerialKey, Microsoft.Win32.RegistryValueKind.String)
			SetSerialKeyToReg = True
		Catch ex As Exception
			mExMessage = ex.Message
			SetSerialKeyToReg = False
		End Try


	End Function

	''' <summary>
	''' Adds the key as a new value named after the current value count. With two values present the
	''' name is "SN3". ControllaAttivazioneInstrument later tries every value in the key, so all
	''' stored entries count as candidates. SetValue without a kind stores the string as REG_SZ.
	''' </summary>
	Public Function SetInstrumentActKeyToReg() As Boolean
		SetInstrumentActKeyToReg = False

		Try
			Dim rk As Microsoft.Win32.RegistryKey = SetRKInstrument()
			Dim names() As String = rk.GetValueNames()
			Dim name As String = "SN" + CStr(names.Length + 1)
			rk.SetValue(name, mActKey)
			SetInstrumentActKeyToReg = True
		Catch ex As Exception
			mExMessage = ex.Message
			SetInstrumentActKeyToReg = False
		End Try

	End Function

	''' <summary>
	''' Writes mActKey, which the wizard sets only after ControllaAttivazione accepted it.
	''' </summary>
	Public Function SetActKeyToReg() As Boolean
		SetActKeyToReg = False

		Try
			SetRK().SetValue("ActKey", mActKey, Microsoft.Win32.RegistryValueKind.String)
			SetActKeyToReg = True
		Catch ex As Exception
			mExMessage = ex.Message
			SetActKeyToReg = False
		End Try


	End Function

	''' <summary>
	''' Name and Company writes are best-effort: AttivaProdotto ignores their results.
	''' </summary>
	Public Function SetNameToReg() As Boolean
		SetNameToReg = False

		Try
			SetRK().SetValue("Name", mNome, Microsoft.Win32.RegistryValueKind.String)
			SetNameToReg = True
		Catch ex As Exception
			mExMessage = ex.Message
			SetNameToReg = False
		End Try


	End Function

	Public Function SetAziendaToReg() As Boolean
		SetAziendaToReg = False

		Try
			SetRK().SetValue("Company", mAzienda, Microsoft.Win32.RegistryValueKind.String)
			SetAziendaToReg = True
		Catch ex As Exception
			mExMessage = ex.Message
			SetAziendaToReg = False
		End Try


	End Function


#End Region

	''' <summary>
	''' Takes effect only while the trial dialog is open. MyFT is assigned just before ShowDialog
	''' and cleared right after it, so calls at any other time do nothing.
	''' </summary>
	Public Sub RefreshDays(Days As Integer)
		If Not MyFT Is Nothing Then
			MyFT.Days = Days
			MyFT.Refresh()
		End If
	End Sub

	''' <summary>
	''' Runs the external registration program and waits for it to exit. Arguments are key=value
	''' pairs separated by spaces. Booleans format as "True" or "False", and InstallTime uses
	''' ToBinary so the exact DateTime can be restored. Exit code 0 means activated, -1 a user
	''' cancel (message cleared), and anything else an error. Exceptions, such as a missing
	''' executable, are shown in a message box rather than stored in mExMessage.
	''' </summary>
	Public Function AttivaProdottoAdmin(Instrument As Boolean, Lang As String) As Boolean
		Dim strcmd As String
		Dim _process As Process

		Try
			strcmd = "SoftwareKey={0} InstallTime={1} ProdName={2} Instrument={3} SaltaInizio={4}"
			strcmd = String.Format(strcmd, mSoftwareKey, mInstallTime.ToBinary.ToString, mProdName, Instrument.ToString, Instrument.ToString)
			If Instrument And Not (mSerialKey = "") Then
				strcmd = strcmd + String.Format(" SerialNumber={0}", mSerialKey)
			End If
			If Not (Lang = "") Then
				strcmd = strcmd + String.Format(" Lang={0}", Lang)
			End If
			_process = New Process
			_process.StartInfo.Arguments = strcmd
			_process.StartInfo.FileName = "ProductRegistration.exe"
			' Process.Start returns False when no new process was started. The method then returns
			' False without setting a message.
			If _process.Start Then
				_process.WaitForExit()
				Select Case _process.ExitCode
					Case 0
						Return True
					Case -1
						' abort dall'utente
						mExMessage = ""
						Return False
					Case Else
						' errore in attivazione
						mExMessage = "Error during activation."
						Return False
				End Select
			Else
				Return False
			End If
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ProductRegistration")
			Return False
		End Try
	End Function


	''' <summary>
	''' With InizioNormale the opening page runs here: the status check, then the trial or info
	''' dialog. The program is then started with SaltaInizio=True so it skips its own opening page.
	''' Cancelling either dialog returns False without starting it. Without InizioNormale, the
	''' two-argument overload handles the call.
	''' </summary>
	Public Function AttivaProdottoAdmin(Instrument As Boolean, Lang As String, InizioNormale As Boolean) As Boolean
		Dim strcmd As String
		Dim _process As Process

		Try
			If InizioNormale Then

				mSerialKey = ""
				mNome = ""
				mAzienda = ""
				mActPassword = ""
				mTent = True
				mActKey = ""

				Dim bHaChiave As Boolean = False
				Dim Act As STATO_ATTIVAZIONE
				Act = ControllaAttivazione()
				If Act = STATO_ATTIVAZIONE.SA_ACT Then
					bHaChiave = True
				Else
					bHaChiave = False
				End If

				If Not Instrument Then
					If bHaChiave Then
						GetNameFromReg()
						GetAziendaFromReg()
					End If
				End If

				mExMessage = ""

				Dim _Days As Integer = -1
				Dim Res As Boolean = False


				If Act = STATO_ATTIVAZIONE.SA_TRIAL_ACT Or Act = STATO_ATTIVAZIONE.SA_TRIAL_NO Then
					ucAttivazioneTemporanea.ControllaProva(mInstallTime, _Days)
					MyFT = New fAttivazioneTemporanea
					MyFT.Days = _Days
					If Not mLang Is Nothing Then
						MyFT.UpdateLanguage(mLang)
					End If
					Dim Ris As DialogResult
					Ris = MyFT.ShowDialog()
					MyFT = Nothing
					If Ris = Windows.Forms.DialogResult.OK Then
						Res = True
					Else
						' Abort
					End If

				Else

					' Shows only the licence text before the first ";" and then before the first
					' "+". For example "A+B;C" becomes "A".
					MyInfo = New fInfoAttivazione(bHaChiave, mNome, mAzienda, mLicenza.Split(";".ToCharArray)(0).Split("+".ToCharArray)(0))
					If Not mLang Is Nothing Then
						MyInfo.UpdateLanguage(mLang)
					End If



					If MyInfo.ShowDialog() = Windows.Forms.DialogResult.OK Then
						Res = True
					Else
						' abort dall'utente
						Exit Function
					End If

				End If


				If Res Then
					strcmd = "SoftwareKey={0} InstallTime={1} ProdName={2} Instrument={3} SaltaInizio={4}"
					' SaltaInizio is always True here, whatever Instrument is, because the opening
					' dialogs have already been shown.
					strcmd = String.Format(strcmd, mSoftwareKey, mInstallTime.ToBinary.ToString, mProdName, Instrument.ToString, True)
					If Instrument And Not (mSerialKey = "") Then
						strcmd = strcmd + String.Format(" SerialNumber={0}", mSerialKey)
					End If
					If Not (Lang = "") Then
						strcmd = strcmd + String.Format(" Lang={0}", Lang)
					End If
					_process = New Process
					_process.StartInfo.Arguments = strcmd
					_process.StartInfo.FileName = "ProductRegistration.exe"
					If _process.Start Then
						_process.WaitForExit()
						Select Case _process.ExitCode
							Case 0
								Return True
							Case -1
								' abort dall'utente
								mExMessage = ""
								Return False
							Case Else
								' errore in attivazione
								mExMessage = "Error during activation."
								Return False
						End Select
					Else
						Return False
					End If
				Else
					' Abort
					Exit Function
				End If
			Else
				Return AttivaProdottoAdmin(Instrument, Lang)
			End If

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ProductRegistration")
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns True only when a key was accepted by ControllaAttivazione and stored in the
	''' registry. Every abort returns early with False and no final dialog. With SaltaInizio and a
	''' serial already set, that serial is kept and the status check is skipped, so bHaChiave stays
	''' False. An exception anywhere ends the wizard with its message in mExMessage and the current
	''' NoIN.
	''' </summary>
	Public Function AttivaProdotto(SaltaInizio As Boolean, VisFullLicence As Boolean, Instrument As Boolean) As Boolean

		Dim bHaChiave As Boolean
		Dim Act As STATO_ATTIVAZIONE
		Dim Res As DialogResult
		Dim NoIN As Boolean = False
		Dim sActKey As String = ""

		mStatoAtt = STATO_PROCEDURA.SP_INIZIO
		MyModo = fSceltaAttivazione.MODO_ATT.MA_INTERNET

		' The serial survives only when both SaltaInizio is set and a serial is already present;
		' every other field is cleared on each run.
		If Not (SaltaInizio And Not mSerialKey = "") Then
			mSerialKey = ""
		End If
		mNome = ""
		mAzienda = ""
		mActPassword = ""
		mTent = True
		mActKey = ""

		Try

			' Loop per la navigazione
			Do

				Select Case mStatoAtt
					Case STATO_PROCEDURA.SP_INIZIO
						' Inizio!

						If Not (SaltaInizio And Not mSerialKey = "") Then
							Act = ControllaAttivazione()
							If Act = STATO_ATTIVAZIONE.SA_ACT Then
								bHaChiave = True
							Else
								bHaChiave = False
							End If
						End If

						' Se il prodotto si registra alla partenza è lecito
						' leggere il nome e l'azienda. Ha molto senso 
						' In Business invece è sbagliato leggere l'aziende perchè 
						' bisogna poterle cambiare
						If Not Instrument Then
							If bHaChiave Then
								GetNameFromReg()
								GetAziendaFromReg()
							End If
						End If

						mExMessage = ""

						' SaltaInizio skips both the trial and info dialogs. It still runs the
						' status check above when no serial was supplied.
						If SaltaInizio Then
							mStatoAtt = STATO_PROCEDURA.SP_SCELTA
							Continue Do
						End If

						' Attivazione temporanea!
						' Prove rimanenti
						Dim _Days As Integer = -1
						' Only the trial states show the trial dialog, whose OK goes straight to
						' SP_SCELTA. All other states fall through to the info dialog.
						If Act = STATO_ATTIVAZIONE.SA_TRIAL_ACT Or Act = STATO_ATTIVAZIONE.SA_TRIAL_NO Then
							ucAttivazioneTemporanea.ControllaProva(mInstallTime, _Days)
							MyFT = New fAttivazioneTemporanea
							MyFT.Days = _Days
							If Not mLang Is Nothing Then
								MyFT.UpdateLanguage(mLang)
							End If
							Res = MyFT.ShowDialog()
							MyFT = Nothing
							If Res = Windows.Forms.DialogResult.OK Then
								mStatoAtt = STATO_PROCEDURA.SP_SCELTA
								Continue Do
							Else
								' Abort
								Return NoIN
							End If
						End If


						' Date in inizio
						If VisFullLicence Then
							MyInfo = New fInfoAttivazione(bHaChiave, mNome, mAzienda, mLicenza)

						Else
							MyInfo = New fInfoAttivazione(bHaChiave, mNome, mAzienda, mLicenza.Split(";".ToCharArray)(0).Split("+".ToCharArray)(0))
						End If
						If Not mLang Is Nothing Then
							MyInfo.UpdateLanguage(mLang)
						End If
						Res = MyInfo.ShowDialog()
						If Res = Windows.Forms.DialogResult.OK Then
							mStatoAtt = STATO_PROCEDURA.SP_SCELTA
						Else
							' Abort
							Return NoIN
						End If

					' MyModo is updated only after OK; an abort returns before the assignment.
					Case STATO_PROCEDURA.SP_SCELTA
						MyScelta = New fSceltaAttivazione(MyModo)
						If Not mLang Is Nothing Then
							MyScelta.UpdateLanguage(mLang)
						End If
						Res = MyScelta.ShowDialog()
						If Res = DialogResult.OK Then
							mStatoAtt = STATO_PROCEDURA.SP_SERIALKEY
						Else
							' Abort
							Return NoIN
						End If
						MyModo = MyScelta.Modo

					' The dialog opens prefilled with the current serial. OK takes its SK value,
					' and Yes goes back to the mode choice.
					Case STATO_PROCEDURA.SP_SERIALKEY
						MySK = New fSerialKey(mSerialKey)
						If Not mLang Is Nothing Then
							MySK.UpdateLanguage(mLang)
						End If
						Res = MySK.ShowDialog()
						If Res = DialogResult.OK Then
							mSerialKey = MySK.SK
							mStatoAtt = STATO_PROCEDURA.SP_DATIREG
						ElseIf Res = Windows.Forms.DialogResult.Yes Then
							mStatoAtt = STATO_PROCEDURA.SP_SCELTA
						Else
							' Abort
							Return NoIN
						End If

					' The first constructor argument is True only in internet mode. Yes goes back
					' to serial entry.
					Case STATO_PROCEDURA.SP_DATIREG
						If MyModo = fSceltaAttivazione.MODO_ATT.MA_INTERNET Then
							MyDA = New fDatiAzienda(True, mNome, mAzienda)
						Else
							MyDA = New fDatiAzienda(False, mNome, mAzienda)
						End If

						If Not mLang Is Nothing Then
							MyDA.UpdateLanguage(mLang)
						End If
						Res = MyDA.ShowDialog()
						If Res = DialogResult.OK Then
							mNome = MyDA.Nome
							mAzienda = MyDA.Azienda
							If MyModo = fSceltaAttivazione.MODO_ATT.MA_INTERNET Then
								' Called for its effect on mActPassword, which is sent to the
								' service below.
								GeneraPasswordAttivazione()

								' These ServicePointManager settings are process-wide and stay in
								' force for later HTTP calls in the same process. The callback
								' accepts only certificates with no SSL policy errors.
								System.Net.ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)
								System.Net.ServicePointManager.Expect100Continue = True
								System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

								' Open, close and send each wait at most one minute; receiving the
								' reply may take up to ten minutes.
								Dim b As BasicHttpBinding = New BasicHttpBinding
								b.Name = "WebWorkerSoap"
								b.CloseTimeout = New TimeSpan(0, 1, 0)
								b.OpenTimeout = New TimeSpan(0, 1, 0)
								b.ReceiveTimeout = New TimeSpan(0, 10, 0)
								b.SendTimeout = New TimeSpan(0, 1, 0)
								' The endpoint comes from application settings, so its scheme
								' decides the security mode on the next line.
								Dim ad As EndpointAddress = New EndpointAddress(My.MySettings.Default.AttivazioneProdotti_it_ceamsupport_www_Service)
								' Transport security requires an https address; an http one (the stand-in on this machine) goes without.
								b.Security.Mode = If(ad.Uri.Scheme = Uri.UriSchemeHttps, BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.None)
								' Instrument activations use the SenzaReg variant of the service
								' call. Any exception shows mErrConn and counts as no key.
								Dim cli As RalravikSupport.ServiceSoapClient = New RalravikSupport.ServiceSoapClient(b, ad)
								' Comunica dati (SK, PW, ver, lic, cliente)
								Try
									If Instrument Then
										sActKey = cli.AttivaLicenzaConProdottoSenzaReg(mSerialKey, mActPassword, mProdName, mNome, mAzienda, "SERVICE_KEY_PLACEHOLDER")
									Else
										sActKey = cli.AttivaLicenzaConProdotto(mSerialKey, mActPassword, mProdName, mNome, mAzienda, "SERVICE_KEY_PLACEHOLDER")
									End If
								Catch ex2 As Exception
									MsgBox(mErrConn, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, mMsgBoxCap)
									sActKey = ""
								End Try


								' The returned key is checked locally against the serial and the
								' machine password before acceptance. Whatever the outcome, the
								' online branch ends in SP_FINE, so a rejected key leads to the
								' final dialog with a False result.
								If Not sActKey = "" Then
									If ControllaAttivazione(mSerialKey, sActKey) Then
										NoIN = True
										mActKey = sActKey
									End If
								End If

								mStatoAtt = STATO_PROCEDURA.SP_FINE

							Else

								' The manual branch starts with mTent True, marking the first
								' attempt.
								mTent = True
								mStatoAtt = STATO_PROCEDURA.SP_INSKEY
							End If
						ElseIf Res = Windows.Forms.DialogResult.Yes Then
							mStatoAtt = STATO_PROCEDURA.SP_SERIALKEY
						Else
							' Abort
							Return NoIN
						End If

					' The password is regenerated each time this state runs, so the dialog always
					' shows the current one. A valid key moves to SP_FINE. An empty or rejected
					' key leaves the state unchanged, so the dialog reopens with mTent False. Yes
					' goes back to company data.
					Case STATO_PROCEDURA.SP_INSKEY
						GeneraPasswordAttivazione()

						MyIns = New fInsChiaveAttivazione(mActPassword, mTent, sActKey)
						If Not mLang Is Nothing Then
							MyIns.UpdateLanguage(mLang)
						End If
						Res = MyIns.ShowDialog()
						If Res = DialogResult.OK Then
							sActKey = MyIns.MyActKey
							If Not sActKey = "" Then
								If ControllaAttivazione(mSerialKey, sActKey) Then
									NoIN = True
									mActKey = sActKey
									mStatoAtt = STATO_PROCEDURA.SP_FINE
								End If
							End If
							If Not NoIN Then
								mTent = False
								' Continua dopo
							Else
								' Verde, vai!
							End If
						ElseIf Res = Windows.Forms.DialogResult.Yes Then
							mStatoAtt = STATO_PROCEDURA.SP_DATIREG
						Else
							' Abort
							Return NoIN
						End If

					Case STATO_PROCEDURA.SP_FINE
						Exit Do

				End Select
			Loop

			' Riche di attivazione
			If NoIN Then
				If Instrument Then
					Dim _ris As Boolean = True
					bHaChiave = True
					If Not SetInstrumentActKeyToReg() Then
						_ris = False
						bHaChiave = False
					End If
					If Not _ris Then
						NoIN = False
						MsgBox(mErrReg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, mMsgBoxCap)
					End If
				Else
					Dim _ris As Boolean = True
					bHaChiave = True
					If Not SetSerialKeyToReg() Then
						_ris = False
						bHaChiave = False
					End If
					If Not SetActKeyToReg() Then
						_ris = False
						bHaChiave = False
					End If
					SetNameToReg()
					SetAziendaToReg()

					If Not _ris Then
						NoIN = False
						MsgBox(mErrReg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, mMsgBoxCap)
					End If
				End If
			End If

			' The final dialog receives the outcome and is reached only by finishing the loop,
			' never by an abort.
			MyFine = New fFine(NoIN)
			If Not mLang Is Nothing Then
				MyFine.UpdateLanguage(mLang)
			End If
			MyFine.ShowDialog()

		Catch ex As Exception
			mExMessage = ex.Message
		End Try

		Return NoIN
	End Function

	''' <summary>
	''' Returns True only when sslPolicyErrors is None. Certificates with chain, name or
	''' availability errors are therefore rejected.
	''' </summary>
	Function AcceptAllCertifications(sender As Object, certification As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean
		Return sslPolicyErrors = SslPolicyErrors.None
	End Function

	''' <summary>
	''' Full wizard with the opening page, shortened licence text and the non-instrument registry
	''' layout.
	''' </summary>
	Public Function AttivaProdotto() As Boolean
		Return AttivaProdotto(False, False, False)
	End Function

	''' <summary>
	''' Online activation without dialogs, using mSerialKey and mProdName set beforehand and always
	''' the SenzaReg service call. The accepted key goes only into mActKey. Nothing is written to
	''' the registry, so a caller must call SetActKeyToReg or SetSerialKeyToReg itself. The
	''' connection setup lies outside the Try, so an invalid endpoint setting throws to the caller.
	''' </summary>
	Public Function AttivaProdottoSenzaUI(Nome As String, Azienda As String) As Boolean
		Dim sActKey As String
		AttivaProdottoSenzaUI = False

		' Passwaord attivazione uguale alla riga precendente
		GeneraPasswordAttivazione()

		System.Net.ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)
		System.Net.ServicePointManager.Expect100Continue = True
		System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

		Dim b As BasicHttpBinding = New BasicHttpBinding
		b.Name = "WebWorkerSoap"
		b.CloseTimeout = New TimeSpan(0, 1, 0)
		b.OpenTimeout = New TimeSpan(0, 1, 0)
		b.ReceiveTimeout = New TimeSpan(0, 10, 0)
		b.SendTimeout = New TimeSpan(0, 1, 0)
		Dim ad As EndpointAddress = New EndpointAddress(My.MySettings.Default.AttivazioneProdotti_it_ceamsupport_www_Service)
		b.Security.Mode = If(ad.Uri.Scheme = Uri.UriSchemeHttps, BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.None)
		Dim cli As RalravikSupport.ServiceSoapClient = New RalravikSupport.ServiceSoapClient(b, ad)
		' Comunica dati (SK, PW, ver, lic, cliente)
		Try
			' Name and company are stored before the call, so they remain set even if the service
			' call throws.
			mNome = Nome
			mAzienda = Azienda
			sActKey = cli.AttivaLicenzaConProdottoSenzaReg(mSerialKey, mActPassword, mProdName, mNome, mAzienda, "SERVICE_KEY_PLACEHOLDER")
		Catch ex As Exception
			mExMessage = ex.Message
			sActKey = ""
		End Try


		If Not sActKey = "" Then
			If ControllaAttivazione(mSerialKey, sActKey) Then
				AttivaProdottoSenzaUI = True
				mActKey = sActKey
			End If
		End If
	End Function


	''' <summary>
	''' Keeps Lang for the dialogs opened later. Messages come from the cAttivazione section and the
	''' caption from Generali. A section whose SetSection returns False leaves its strings
	''' unchanged.
	''' </summary>
	Public Sub UpdateLanguage(Lang As cLanguage) Implements ILanguage.UpdateLanguage
		mLang = Lang

		If Lang.SetSection("cAttivazione") Then
			mCh1NonTr = Lang.CercaVoce("Ch1NonTr", mCh1NonTr)
			mCh2NonTr = Lang.CercaVoce("Ch2NonTr", mCh2NonTr)
			mCh3NonTr = Lang.CercaVoce("Ch3NonTr", mCh3NonTr)
			mCh4NonTr = Lang.CercaVoce("Ch4NonTr", mCh4NonTr)
			mCh5NonTr = Lang.CercaVoce("Ch5NonTr", mCh5NonTr)
			mErrConn = Lang.CercaVoce("ErrConn", mErrConn)
			mErrReg = Lang.CercaVoce("ErrReg", mErrReg)
		End If
		If Lang.SetSection("Generali") Then
			mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
		End If

	End Sub

	''' <summary>
	''' IntPtr.Size is 8 only in a 64-bit process, so a 32-bit process on 64-bit Windows also gets
	''' True.
	''' </summary>
	Public Function Is32Bit() As Boolean
		If IntPtr.Size = 8 Then
			' 64 bit machine
			Return False
		Else
			' 32 bit machine
			Return True
		End If
	End Function

End Class
