-- Rows a fresh install needs, run after db/tables/*.sql when the SQL Server stand-in makes a new database
-- (stubs/sqlserver, --init). SQLite syntax; each part appends its rows in a block headed "-- NNN ...".

-- 035 Renmenex.Helper: product settings that 027 reads through SettingHelper.GetSetting("PROD", key)
-- (category and specification ids of the product seed), and the SM_UI program labels of 031's reports
-- in German (language 0) and English (language 3).
INSERT INTO PROD_Code_GeneralSettings (Setting_Key, Setting_Value, hide) VALUES
    ('ProductType_Category_Id', '1', 0),
    ('Brand_Category_id', '2', 0),
    ('Display_Specification_id', '1', 0);
INSERT INTO SM_UI_Code_LabelProgram (SM_UI_Code_LabelProgram_id, Label_Key) VALUES
    (1, 'LblGeneral_State'), (2, 'LblResults_Average'), (3, 'LblResults_ColorAnswer'),
    (4, 'LblResults_ColorQuestionLevel1'), (5, 'LblResults_ColorQuestionLevel2'), (6, 'LblResults_ColorQuestionRoot'),
    (7, 'LblResults_ColorStructure'), (8, 'LblResults_Comment'), (9, 'LblResults_ContactAddress'),
    (10, 'LblResults_ContactCity'), (11, 'LblResults_ContactCompany'), (12, 'LblResults_ContactFirstname'),
    (13, 'LblResults_ContactId'), (14, 'LblResults_ContactLastname'), (15, 'LblResults_ContactMail'),
    (16, 'LblResults_ContactPhone'), (17, 'LblResults_ContactPostalcode'), (18, 'LblResults_ContactSalutation'),
    (19, 'LblResults_DateSearch'), (20, 'LblResults_Name'), (21, 'LblResults_Note'),
    (22, 'LblResults_ParticipationStart'), (23, 'LblResults_PercentAnswered'), (24, 'LblResults_Selection'),
    (25, 'LblResults_Survey'), (26, 'LblResults_SurveyOnlineSelect'), (27, 'LblResults_TotalPersonAnswered');
INSERT INTO SM_UI_Code_LabelProgram_Lang (fk_SM_UI_Code_LabelProgram_id, fk_language_id, Label) VALUES
    (1, 0, 'Status'), (1, 3, 'State'),
    (2, 0, 'Durchschnitt'), (2, 3, 'Average'),
    (3, 0, 'Antwort'), (3, 3, 'Answer'),
    (4, 0, 'Frage Ebene 1'), (4, 3, 'Question level 1'),
    (5, 0, 'Frage Ebene 2'), (5, 3, 'Question level 2'),
    (6, 0, 'Hauptfrage'), (6, 3, 'Main question'),
    (7, 0, 'Farben'), (7, 3, 'Colours'),
    (8, 0, 'Kommentar'), (8, 3, 'Comment'),
    (9, 0, 'Adresse'), (9, 3, 'Address'),
    (10, 0, 'Ort'), (10, 3, 'City'),
    (11, 0, 'Firma'), (11, 3, 'Company'),
    (12, 0, 'Vorname'), (12, 3, 'First name'),
    (13, 0, 'Kontakt-Nr.'), (13, 3, 'Contact id'),
    (14, 0, 'Nachname'), (14, 3, 'Last name'),
    (15, 0, 'E-Mail'), (15, 3, 'E-mail'),
    (16, 0, 'Telefon'), (16, 3, 'Phone'),
    (17, 0, 'PLZ'), (17, 3, 'Postal code'),
    (18, 0, 'Anrede'), (18, 3, 'Salutation'),
    (19, 0, 'Zeitraum'), (19, 3, 'Period'),
    (20, 0, 'Name'), (20, 3, 'Name'),
    (21, 0, 'Hinweis'), (21, 3, 'Note'),
    (22, 0, 'Teilnahmebeginn'), (22, 3, 'Participation start'),
    (23, 0, 'Prozent beantwortet'), (23, 3, 'Percent answered'),
    (24, 0, 'Auswahl'), (24, 3, 'Selection'),
    (25, 0, 'Umfrage'), (25, 3, 'Survey'),
    (26, 0, 'Online-Umfrage'), (26, 3, 'Online survey'),
    (27, 0, 'Anzahl Antwortende'), (27, 3, 'Total answered');
-- end 035
-- 016 Renmenex.Labelling: the languages (0 German, 3 English, as 005's DefinedLanguageId numbers them) and the
-- UILabelling texts that the CU back end's shell and admin screens of 013 ask getString for
-- (bar, tool_link, LockedObjects, CUSettings).
INSERT INTO [LANGUAGE] (language_id, name, active, dir, name2) VALUES
    (0, 'Deutsch', 1, 'de', 'de'),
    (3, 'English', 1, 'en', 'en');
INSERT INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('LanguageLabel', 0, 'Sprache'), ('LanguageLabel', 3, 'Language'),
    ('HelpButton', 0, 'Hilfe'), ('HelpButton', 3, 'Help'),
    ('ProfileLabel', 0, 'Profil'), ('ProfileLabel', 3, 'Profile'),
    ('LogOutButton', 0, 'Abmelden'), ('LogOutButton', 3, 'Log out'),
    ('LogOutConfirmMessage', 0, 'Wollen Sie sich wirklich abmelden?'), ('LogOutConfirmMessage', 3, 'Do you really want to log out?'),
    ('LinkLabel', 0, 'Link'), ('LinkLabel', 3, 'Link'),
    ('SameFrameLabel', 0, 'Im gleichen Fenster'), ('SameFrameLabel', 3, 'Same frame'),
    ('NewWindowLabel', 0, 'Neues Fenster'), ('NewWindowLabel', 3, 'New window'),
    ('OtherLabel', 0, 'Anderes'), ('OtherLabel', 3, 'Other'),
    ('OpenInLabel', 0, 'Öffnen in'), ('OpenInLabel', 3, 'Open in'),
    ('LockedObject_LockedPages', 0, 'Gesperrte Seiten'), ('LockedObject_LockedPages', 3, 'Locked pages'),
    ('LockedObject_Pages', 0, 'Seiten'), ('LockedObject_Pages', 3, 'Pages'),
    ('SettingManagementLabel', 0, 'Einstellungen verwalten'), ('SettingManagementLabel', 3, 'Settings management'),
    ('NewEntryButton', 0, 'Neuer Eintrag'), ('NewEntryButton', 3, 'New entry'),
    ('NewSettingLabel', 0, 'Neue Einstellung'), ('NewSettingLabel', 3, 'New setting'),
    ('IDLabel', 0, 'ID'), ('IDLabel', 3, 'ID'),
    ('KeyLabel', 0, 'Schlüssel'), ('KeyLabel', 3, 'Key'),
    ('ValueLabel', 0, 'Wert'), ('ValueLabel', 3, 'Value'),
    ('SaveButton', 0, 'Speichern'), ('SaveButton', 3, 'Save'),
    ('CancelButton', 0, 'Abbrechen'), ('CancelButton', 3, 'Cancel'),
    ('DeleteButton', 0, 'Löschen'), ('DeleteButton', 3, 'Delete'),
    ('ConfirmDeleteLabel', 0, 'Diesen Eintrag löschen?'), ('ConfirmDeleteLabel', 3, 'Delete this entry?'),
    ('RequiredFieldLabel', 0, 'Pflichtfeld'), ('RequiredFieldLabel', 3, 'Required field'),
    ('KeyExistedLabel', 0, '{0} existiert bereits.'), ('KeyExistedLabel', 3, '{0} already exists.'),
    ('MessageSaveLabel', 0, 'Der Eintrag wurde gespeichert.'), ('MessageSaveLabel', 3, 'The entry was saved.'),
    ('MessageDeleteLabel', 0, 'Der Eintrag wurde gelöscht.'), ('MessageDeleteLabel', 3, 'The entry was deleted.');
-- the titles, tabs, buttons and messages that the other hosted screens and controls read through getString (German 0)
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('ActivityLabel', 0, 'Aktivitäten'), ('ContactPersonLabel', 0, 'Kontaktperson'),
    ('ContactTypeLabel', 0, 'Kontaktart'),
    ('DateValidationErrorMessage', 0, 'Bitte ein gültiges Datum eingeben (TT.MM.JJJJ).'),
    ('DeleteLabel', 0, 'Löschen'), ('FollowUpLabel', 0, 'Nachfassen'), ('NoticeLabel', 0, 'Notiz'),
    ('PageLabel', 0, 'Seite'), ('ProjectTypeLabel', 0, 'Projektart'), ('ResponsibleLabel', 0, 'Verantwortlich'),
    ('DeleteQuestionMessage ', 0, 'Soll dieser Eintrag gelöscht werden?'), ('EmployeesLabel', 0, 'Mitarbeitende'),
    ('KZLabel', 0, 'Kürzel'), ('OfferOverviewLabel', 0, 'Offerten'), ('OffertNrLabel', 0, 'Offert-Nr.'),
    ('OffertTypeLabel', 0, 'Offertart'), ('OriginLabel', 0, 'Herkunft'), ('PriorityLabel', 0, 'Priorität'),
    ('QuoteLabel', 0, 'Offertbetrag'), ('ValidationHeaderLabel', 0, 'Bitte die Eingaben prüfen:'),
    ('ValidatorRangeErrorMessage', 0, '[Mark]: Der Wert liegt ausserhalb des gültigen Bereichs.'),
    ('OrderLabel', 0, 'Bestellung'), ('OrderNumberLabel', 0, 'Bestell-Nr.'), ('OrderOverviewLabel', 0, 'Bestellungen'),
    ('PriceLabel', 0, 'Preis'), ('AppendixLabel', 0, 'Adresszusatz'), ('ArtNrLabel', 0, 'Art.-Nr.'),
    ('CCardCompanyLabel', 0, 'Kartenart'), ('CCardExpiresLabel', 0, 'Gültig bis'), ('CCardLabel', 0, 'Kreditkarte'),
    ('CCardNrLabel', 0, 'Kartennummer'), ('CCardOwnerLabel', 0, 'Karteninhaber'), ('CompanyLabel', 0, 'Firma'),
    ('CountryLabel', 0, 'Land'), ('LicenceLabel', 0, 'Lizenz'), ('ManufacturerLabel', 0, 'Hersteller'),
    ('MwStLabel', 0, 'MwSt.'), ('OrderSaveButton', 0, 'Bestellung speichern'),
    ('PaymentMethodLabel', 0, 'Zahlungsart'), ('PhoneLabel', 0, 'Telefon'), ('PlzCityLabel', 0, 'PLZ / Ort'),
    ('ProductLabel', 0, 'Produkt'), ('QuantityLabel', 0, 'Menge'), ('SalutationLabel', 0, 'Anrede'),
    ('SearchNothingFoundMessage', 0, 'Es wurde nichts gefunden.'), ('SearchProductLabel', 0, 'Produkt suchen'),
    ('ShippingDateLabel', 0, 'Lieferdatum'), ('SpecialOfferLabel', 0, 'Aktionen'), ('StreetLabel', 0, 'Strasse'),
    ('TotalInclTaxLabel', 0, 'Total inkl. MwSt.'), ('TotalLabel', 0, 'Total'), ('ProductOverviewLabel', 0, 'Produkte'),
    ('ClipBoardCopyLabel', 0, 'In die Zwischenablage kopieren'), ('EmployerLabel', 0, 'Arbeitgeber'),
    ('ActivityTypeTabLabel', 0, 'Aktivitätsarten'), ('NotationLabel', 0, 'Bezeichnung'), ('NumberLabel', 0, 'Nummer'),
    ('CostTypeTabLabel', 0, 'Kostenarten'), ('ExpensesLabel', 0, 'Spesen'), ('DateSending', 0, 'Versanddatum'),
    ('DeliveryIDLabel', 0, 'Versand-ID'), ('NewsletterIDLabel', 0, 'Newsletter-ID'), ('Outbox', 0, 'Absender'),
    ('ActivityStatusTabLabel', 0, 'Aktivitätsstatus'), ('ProjectTypeTabLabel', 0, 'Projektarten'),
    ('ParticipationDate', 0, 'Teilnahmedatum'), ('SurveyName', 0, 'Umfrage'), ('Surveys', 0, 'Umfragen'),
    ('ActivityAdminLabel', 0, 'Beziehungsmanagement verwalten'), ('ActionLabel', 0, 'Aktion'),
    ('CompetitionLabel', 0, 'Wettbewerb'), ('OfferLabel', 0, 'Offerte'), ('ProductsLabel', 0, 'Produkte'),
    ('SurveyLabel', 0, 'Umfrage'), ('InfoLabel', 0, 'Info'), ('ContactShopOrdersLabel', 0, 'Shop-Bestellungen'),
    ('PendingChangesLabel', 0, 'Offene Änderungen'),
    ('PendingContactDeleteMutationsLabel', 0, 'Offene Löschungen (Mutationen)'),
    ('PendingContactDeletionsLabel', 0, 'Offene Löschungen'), ('PendingContactMutationsLabel', 0, 'Offene Mutationen'),
    ('PendingNewContactsLabel', 0, 'Neue Kontakte'), ('ProductCategoriesLabel', 0, 'Produktkategorien'),
    ('SecureAraLoginPage', 0, 'Logins'), ('AutoResponderCategorieLabel', 0, 'Autoresponder-Kategorien'),
    ('ClearButton', 0, 'Leeren'), ('EditTextLabel', 0, 'Text bearbeiten'), ('InactiveLabel', 0, 'Inaktiv'),
    ('NLCategorieLabel', 0, 'Newsletter-Kategorien'), ('NoButton', 0, 'Nein'),
    ('ShowExpirationLabel', 0, 'Ablauf anzeigen'), ('ShowRightsLabel', 0, 'Rechte anzeigen'),
    ('ShowStatusLabel', 0, 'Status anzeigen'), ('YesButton', 0, 'Ja'),
    ('CannotSaveLanguageLabel', 0, 'Die Sprache konnte nicht gespeichert werden.'),
    ('CannotSaveNewPasswordLabel', 0, 'Das neue Passwort konnte nicht gespeichert werden.'),
    ('CannotSaveNewUsernameLabel', 0, 'Der neue Benutzername konnte nicht gespeichert werden.'),
    ('ChangePasswordLabel', 0, 'Passwort ändern'), ('ChangeUsernameLabel', 0, 'Benutzername ändern'),
    ('ConfirmPasswordRequiredLabel', 0, 'Bitte das Passwort bestätigen.'),
    ('CurrentUsernameLabel', 0, 'Aktueller Benutzername'), ('LanguageSavedLabel', 0, 'Die Sprache wurde gespeichert.'),
    ('NewPasswordLabel', 0, 'Neues Passwort'), ('NewPasswordRequiredLabel', 0, 'Bitte ein neues Passwort eingeben.'),
    ('NewUsernameLabel', 0, 'Neuer Benutzername'),
    ('NewUsernameRequiredLabel', 0, 'Bitte einen neuen Benutzernamen eingeben.'),
    ('NewUsernameSavedLabel', 0, 'Der neue Benutzername wurde gespeichert.'),
    ('UILanguageLabel', 0, 'Sprache der Oberfläche'), ('ChangePositionLabel', 0, 'Reihenfolge ändern'),
    ('FormularCategoriesCampaignLabel', 0, 'Kampagnen-Kategorien'),
    ('FormularCategoriesMandatoryLabel', 0, 'Pflicht-Kategorien'),
    ('FormularCategoriesNewsletterLabel', 0, 'Newsletter-Kategorien'), ('FormularFieldsLabel', 0, 'Formularfelder'),
    ('FormularIPRestrictionLabel', 0, 'IP-Beschränkung'), ('DeliveryLabel', 0, 'Versand'),
    ('FormCategoriesTitleLabel', 0, 'Kategorien des Formulars'), ('FormDataFormLabel', 0, 'Formular'),
    ('FormDelQuestionFieldLabel', 0, 'Soll dieses Formular gelöscht werden?'),
    ('FormManagementEditLabel', 0, 'Login-Formular bearbeiten'), ('FormManagementFormNameLabel', 0, 'Formularname'),
    ('FormManagementLabel', 0, 'Login-Formulare'), ('FormMesgAccountLockLabel', 0, 'Meldung bei gesperrtem Konto'),
    ('FormMesgErrorLabel', 0, 'Meldung bei falscher Anmeldung'),
    ('FormMesgPasswordExpireLabel', 0, 'Meldung bei abgelaufenem Passwort'),
    ('PassExpireNotifyLabel', 0, 'Hinweis vor Passwortablauf (Tage)'),
    ('PassLengthIntLabel', 0, 'Minimale Passwortlänge'), ('PassLengthMaxLabel', 0, 'Maximale Passwortlänge'),
    ('PasswordExprireLabel', 0, 'Passwort gültig (Tage)'), ('PasswordFailedTryLabel', 0, 'Erlaubte Fehlversuche'),
    ('PasswordHistCheckLabel', 0, 'Frühere Passwörter sperren'),
    ('PasswordIncludeCharacterLabel', 0, 'Muss Buchstaben enthalten'),
    ('PasswordIncludeNumberLabel', 0, 'Muss Ziffern enthalten'),
    ('PasswordIncludeSpecCharacterLabel', 0, 'Muss Sonderzeichen enthalten'),
    ('PasswordIncludeUpLowLabel', 0, 'Muss Gross- und Kleinbuchstaben enthalten'),
    ('FormPropertiesLabel', 0, 'Formulareigenschaften'),
    ('AcceptChangeFailed', 0, 'Die Änderung konnte nicht übernommen werden.'),
    ('AcceptChanges', 0, 'Änderungen übernehmen'), ('ActiveContactLabel', 0, 'Aktueller Kontakt'),
    ('BackToReviewContact', 0, 'Zurück zum Kontaktvergleich'),
    ('ContinueWithTheNextStep', 0, 'Weiter zum nächsten Schritt'),
    ('DenyChangeFailed', 0, 'Die Änderung konnte nicht abgelehnt werden.'), ('DenyChanges', 0, 'Änderungen ablehnen'),
    ('DoNotUseEmptyValues', 0, 'Leere Werte nicht übernehmen'), ('PropertyNameLabel', 0, 'Feld'),
    ('ReallyAcceptChangesQuestion', 0, 'Sollen die Änderungen übernommen werden?'),
    ('RequestedChangeLabel', 0, 'Gewünschte Änderung'), ('SkipThisStep', 0, 'Schritt überspringen'),
    ('Step', 0, 'Schritt'), ('StepDescription_CheckAndCorrectCategories', 0, 'Kategorien prüfen und korrigieren'),
    ('StepDescription_CheckAndCorrectContact', 0, 'Kontakt prüfen und korrigieren'),
    ('StepDescription_SelectChangeToCheckAndApprove', 0, 'Änderung zum Prüfen und Freigeben wählen'),
    ('ValueToUseLabel', 0, 'Zu übernehmender Wert'),
    ('StepDescription_CheckAndDeleteContact', 0, 'Kontakt prüfen und löschen'),
    ('StepDescription_SelectChangeToCheckAndFindContact', 0, 'Änderung wählen und Kontakt suchen'),
    ('SecureAltPasswordFieldLabel', 0, 'Alternatives Passwort'),
    ('SecureComparePassFieldLabel', 0, 'Die Passwörter stimmen nicht überein.'),
    ('SecureConfirmPasswordFieldLabel', 0, 'Passwort bestätigen'),
    ('SecureDelQuestionFieldLabel', 0, 'Soll dieses Login gelöscht werden?'), ('SecureFormFieldLabel', 0, 'Formular'),
    ('SecureLoginDisableFieldLabel', 0, 'Login gesperrt'), ('SecureNoFieldLabel', 0, 'Nein'),
    ('SecurePasswordFieldLabel', 0, 'Passwort'), ('SecureStatusFieldLabel', 0, 'Status'),
    ('SecureUserNameFieldLabel', 0, 'Benutzername'), ('SecureYesFieldLabel', 0, 'Ja'),
    ('AddressBasicSelectionLabel', 0, 'Adressen: Grundauswahl'), ('AddressFieldLabel', 0, 'Adressfeld'),
    ('AddressSelectionParameterLabel', 0, 'Adressen: Selektionsparameter'),
    ('CategoryBasicSelectionLabel', 0, 'Kategorien: Grundauswahl'), ('CategoryLabel', 0, 'Kategorie'),
    ('CategorySelectionParameterLabel', 0, 'Kategorien: Selektionsparameter'), ('ClickedLabel', 0, 'Geklickt'),
    ('CriteriaTypeLabel', 0, 'Kriterienart'), ('DimensionLabel', 0, 'Dimension'),
    ('InvalidBirthDayLabel', 0, 'Bitte ein gültiges Geburtsdatum eingeben.'),
    ('InvalidBitLabel', 0, 'Bitte 0 oder 1 eingeben.'), ('InvalidDateLabel', 0, 'Bitte ein gültiges Datum eingeben.'),
    ('InvalidIntegerLabel', 0, 'Bitte eine ganze Zahl eingeben.'),
    ('InvalidNumericLabel', 0, 'Bitte eine Zahl eingeben.'),
    ('NewsletterBasicSelectionLabel', 0, 'Newsletter: Grundauswahl'),
    ('NewsletterOutboxLabel', 0, 'Newsletter-Absender'),
    ('NewsletterSelectionParameterLabel', 0, 'Newsletter: Selektionsparameter'),
    ('NewsletterTemplateLabel', 0, 'Newsletter-Vorlage'), ('SelectionDefinitionLabel', 0, 'Selektionskriterium'),
    ('SelectionFieldLabel', 0, 'Selektionsfeld'), ('SubscribeButton', 0, 'Abonnieren'),
    ('UnsubscribeLabel', 0, 'Abgemeldet'),
    ('BaseSchemaNewsletterSelectionsLabel', 0, 'Selektionsbasen der Newsletter'),
    ('DeleteNewsletterBasisLabel', 0, 'Die Selektionsbasis wurde gelöscht.'),
    ('DeleteNewsletterBasisQuestionLabel', 0, 'Soll diese Selektionsbasis gelöscht werden?'),
    ('DenyDeleteNewsletterBasisLabel', 0, 'Die Selektionsbasis wird noch verwendet und kann nicht gelöscht werden.'),
    ('EditLabel', 0, 'Bearbeiten'), ('NewsletterBasisSelectionsLabel', 0, 'Selektionsbasis'),
    ('SelectionNameLabel', 0, 'Name der Selektion'),
    ('RelationInnerLabel', 0, 'Verknüpfung der Felder'), ('RelationOutterLabel', 0, 'Verknüpfung der Gruppen'),
    ('RelationsBetweenGroupsLabel', 0, 'Verknüpfung zwischen den Gruppen'),
    ('RelationsSelectionLabel', 0, 'Verknüpfung der Selektionen'),
    ('SubSelectionGroupLabel', 0, 'Untergruppe'),
    ('ConfirmDeleteFormatMessage', 0, 'Soll dieser Eintrag gelöscht werden?'),
    ('CopyCutMessageLabel', 0, 'Der Eintrag wurde zum Einfügen vorgemerkt.'),
    ('PasteMessageLabel', 0, 'Bitte die Stelle zum Einfügen wählen.'),
    ('SafariPasteMessageLabel', 0, 'Bitte mit Ctrl+V einfügen.'),
    ('DeleteRelation2Label', 0, 'Soll diese Beziehung entfernt werden?'),
    ('DeleteRelationLabel', 0, 'Beziehung entfernen'), ('LegalPersonsLabel', 0, 'Firmen'),
    ('NaturalPersonsLabel', 0, 'Personen'), ('NewMAButton', 0, 'Neue Mitarbeiterin / neuer Mitarbeiter'),
    ('NewSubcompanyButton', 0, 'Neue Tochterfirma'),
    ('RelationsLabel', 0, 'Beziehungen'), ('RemoveButton', 0, 'Entfernen'),
    ('BequeathCategoriesLabel', 0, 'Kategorien vererben'),
    ('InputDatesNotValidLabel', 0, 'Die eingegebenen Daten sind ungültig.'),
    ('SetContactTitleLabel', 0, 'Kontakt zuweisen'), ('SetContact_Assign', 0, 'Zuweisen'),
    ('SetContact_Cancel', 0, 'Abbrechen'), ('SetContact_Category', 0, 'Kategorie'),
    ('SetContact_Contact', 0, 'Kontakt'), ('SetContact_Right', 0, 'Recht'),
    ('SetContact_SaveAndClose', 0, 'Speichern und schliessen'), ('TestPerson', 0, 'Testperson'),
    ('UnsubsribeLabel', 0, 'Abgemeldet am'),
    ('CategoryFormExistedLabel', 0, 'Diese Kategorie ist dem Formular schon zugewiesen.'),
    ('DataSavedLabel', 0, 'Die Daten wurden gespeichert.'), ('FormLabel', 0, 'Formular'),
    ('FormfieldsLabel', 0, 'Formularfelder'),
    ('SeparateFormfieldsLabel', 0, 'Bitte die Formularfeld-IDs mit Komma trennen.'), ('Disabled', 0, 'Deaktiviert'),
    ('FormIdLabel', 0, 'Formular-ID'), ('IPFromLabel', 0, 'IP von'), ('IPToLabel', 0, 'IP bis'),
    ('ValidFromLabel', 0, 'Gültig von'), ('ValidToLabel', 0, 'Gültig bis'),
    ('ActivateHashValue', 0, 'Hash-Link aktivieren'), ('BlockingMessage', 0, 'Sperrmeldung'),
    ('DifferentPasswordInForm', 0, 'Eigenes Passwort je Formular'), ('FormDescriptionLabel', 0, 'Beschreibung'),
    ('FormNameLabel', 0, 'Formularname'), ('FormulareCreatePasswordLabel', 0, 'Passwort selbst wählen'),
    ('FormulareGeneratePasswordLabel', 0, 'Passwort erzeugen'), ('FormulareLengthPasswordLabel', 0, 'Passwortlänge'),
    ('FormulareTitleLabel', 0, 'Formulareinstellungen'), ('FromularePasswordLabel', 0, 'Passwort'),
    ('LimitNumberEmailSend', 0, 'Höchstzahl gesendeter E-Mails'),
    ('MaxNumberUnsuccessfullyLogin', 0, 'Höchstzahl fehlgeschlagener Logins'), ('OptInLabel', 0, 'Opt-in'),
    ('OptOutLabel', 0, 'Opt-out'), ('BequeathCategoriesChildEntryLabel', 0, 'An Einträge vererben'),
    ('BequeathCategoriesSubPageLabel', 0, 'An Unterseiten vererben'),
    ('BequeathCategoriesThisPageLabel', 0, 'Nur diese Seite'), ('AdvancedSelectionLabel', 0, 'Erweiterte Selektion'),
    ('SearchAgain', 0, 'Erneut suchen'),
    ('SearchNothingFoundForCombinationUseMagnifier', 0, 'Für diese Kombination wurde nichts gefunden. Bitte mit der Lupe suchen.'),
    ('DeleteErrorMessage ', 0, 'Der Eintrag konnte nicht gelöscht werden.'), ('DetailTextLabel', 0, 'Detailtext'),
    ('ParentCategorieLabel', 0, 'Übergeordnete Kategorie'), ('SMSCodeLabel', 0, 'SMS-Code'),
    ('SMSRecipientLabel', 0, 'SMS-Empfänger'), ('SMSSenderLabel', 0, 'SMS-Absender'),
    ('ShowTextLabel', 0, 'Text anzeigen'), ('CategoryLanguagesLabel', 0, 'Sprachen der Kategorie'),
    ('IndividualLanguageLabel', 0, 'Eigene Sprache'), ('NoneLabel', 0, 'Keine'),
    ('CategoryGroupLabel', 0, 'Kategoriegruppe'), ('LimitPassworkCheck', 0, 'Passwort beschränkt'),
    ('LockVisibleHeader', 0, 'Gesperrt sichtbar'), ('LoginCheck', 0, 'Login-Prüfung'),
    ('MandatoryHeader', 0, 'Pflicht'), ('CountTestContactLabel', 0, 'Anzahl Testpersonen'),
    ('SelectAllLabel', 0, 'Alle auswählen'), ('BranchLabel', 0, 'Branche'), ('DepartmentLabel', 0, 'Abteilung'),
    ('DistrictLabel', 0, 'Bezirk'), ('DropDownFieldsLabel', 0, 'Auswahllisten'),
    ('InvestorTypeLabel', 0, 'Anlegertyp'), ('JobLabel', 0, 'Beruf'), ('MaritalStatusLabel', 0, 'Zivilstand'),
    ('NumberRequiredLabel', 0, 'Bitte eine Nummer eingeben.'), ('PositionIDLabel', 0, 'Position'),
    ('RegionLabel', 0, 'Region'), ('SexLabel', 0, 'Geschlecht'),
    ('ConfirmDeleteItemLabel', 0, '{0} wirklich löschen?'),
    ('NewSubGroupLabel', 0, 'Neue Untergruppe'), ('AddressFieldDefinitionLabel', 0, 'Adressfelder'),
    ('BaseSchemaDefinitionsNewsletterSelectionsLabel', 0, 'Definition der Selektionsbasis'),
    ('CategoryFieldDefinitionLabel', 0, 'Kategoriefelder'),
    ('NewsletterOutboxTemplateDefinitionLabel', 0, 'Newsletter-Absender und -Vorlagen'),
    ('SelectAllDimensionsLabel', 0, 'Alle Dimensionen'), ('SelectAllFieldsLabel', 0, 'Alle Felder'),
    ('SelectAllOutboxesLabel', 0, 'Alle Absender'), ('ContactSearchLabel', 0, 'Kontaktsuche'),
    ('AddNewCategoriesButtonLabel', 0, 'Kategorien hinzufügen'),
    ('NewsletterCategoryLabel', 0, 'Newsletter-Kategorien'), ('NewsletterSendingOptionLabel', 0, 'Versandoptionen'),
    ('NotSendWithoutIndContentLabel', 0, 'Nicht senden ohne individuellen Inhalt'),
    ('NumOfRecipientsLasbel', 0, 'Anzahl Empfänger'), ('CancelButtonLabel', 0, 'Abbrechen'),
    ('CategoriesEditorFormTitleLabel', 0, 'Kategorien bearbeiten'),
    ('SaveAndReturnButtonLabel', 0, 'Speichern und zurück'), ('Blocked', 0, 'Gesperrt'), ('FormId', 0, 'Formular-ID'),
    ('LastLoginFailLabel', 0, 'Letztes fehlgeschlagenes Login'), ('TotalLoginFailLabel', 0, 'Fehlgeschlagene Logins'),
    ('AllCategoriesLabel', 0, 'Alle Kategorien'), ('AssignedCategoriesLabel', 0, 'Zugewiesene Kategorien'),
    ('NewCategoryLabel', 0, 'Neue Kategorie'), ('DocumentCategoryLabel', 0, 'Dokumentkategorie'),
    ('DocumentsLabel', 0, 'Dokumente'), ('RequiredValidationErrorMessage', 0, 'Bitte alle Pflichtfelder ausfüllen.'),
    ('AddressDataLabel', 0, 'Adressdaten'), ('BlogUnsaveMsg', 0, 'Der Blogbeitrag ist nicht gespeichert.'),
    ('InvalidTimeMessage', 0, 'Bitte eine gültige Zeit eingeben (HH:MM).'), ('AllFilesLabel', 0, 'alle Dateien'),
    ('AllImagesLabel', 0, 'alle Bilder'), ('AllSubpagesLabel', 0, 'alle Unterseiten'), ('FilesLabel', 0, 'Dateien'),
    ('ImagesLabel', 0, 'Bilder'), ('NewFilesLabel', 0, 'neue Dateien'), ('NewImagesLabel', 0, 'neue Bilder'),
    ('NoFilesLabel', 0, 'keine Dateien'), ('NoImagesLabel', 0, 'keine Bilder'),
    ('NoSubpagesLabel', 0, 'keine Unterseiten'), ('OnlySubPagesLabel', 0, 'nur Unterseiten'),
    ('PublishFTPServerAlternativeLabel', 0, 'Alternativer FTP-Server'),
    ('PublishFTPServerBothLabel', 0, 'Beide FTP-Server'), ('PublishFTPServerLabel', 0, 'FTP-Server'),
    ('PublishFTPServerMainLabel', 0, 'Haupt-FTP-Server'), ('SubPagesLabel', 0, 'Unterseiten'),
    ('FriendlyErrorMessage', 0, 'Es ist ein Fehler aufgetreten. Bitte später noch einmal versuchen.'),
    ('LoadDataMessage0', 0, 'Die Daten wurden geladen.'),
    ('LoadDataMessage1', 0, 'Für diese Liste ist keine Prozedur angegeben.'),
    ('LoadDataMessage2', 0, 'Beim Laden der Daten ist ein Datenbankfehler aufgetreten.'),
    ('LoadDataMessage3', 0, 'Es wurden keine Daten gefunden.'), ('AddAllItemsLabel', 0, 'Alle hinzufügen'),
    ('AddSelectedItemsLabel', 0, 'Auswahl hinzufügen'), ('ConfirmRemovePart', 0, 'Soll dieser Teil entfernt werden?'),
    ('Down', 0, 'Nach unten'), ('MoveDownLabel', 0, 'Nach unten verschieben'),
    ('MoveUpLabel', 0, 'Nach oben verschieben'), ('RemoveAllItemsLabel', 0, 'Alle entfernen'),
    ('RemoveSelectedItemsLabel', 0, 'Auswahl entfernen'), ('SelectedItem', 0, 'Gewählte Teile'),
    ('SourceItem', 0, 'Verfügbare Teile'), ('Up', 0, 'Nach oben'), ('AddNewBlogBtn', 0, 'Neuer Blogbeitrag'),
    ('AddNewBlogEntry', 0, 'Beitrag anlegen'), ('BlogOverview', 0, 'Blogübersicht'), ('BlogPage', 0, 'Blogseite'),
    ('CopyBlogEntry', 0, 'Blogbeitrag kopieren'), ('Found', 0, 'Gefunden:'), ('TotalEntry', 0, 'Beiträge total:'),
    ('lblExcuteFilterButton', 0, 'Filtern'), ('lblFilter', 0, 'Filter'),
    ('lblResetFilterButton', 0, 'Filter zurücksetzen'), ('WriteButton', 0, 'In die Vorlage schreiben'),
    ('AbortedLabel', 0, 'Abgebrochen'), ('ActivateLabel', 0, 'Aktivieren'), ('CurrentLabel', 0, 'Aktuell'),
    ('DispatchLabel', 0, 'Versand'), ('IntervalLabel', 0, 'Intervall'), ('LessonLabel', 0, 'Lektion'),
    ('NewLessonButton', 0, 'Neue Lektion'), ('TimeLabel', 0, 'Uhrzeit'),
    ('URLPublicFormLabel', 0, 'Adresse des Anmeldeformulars'),
    ('URLWebDescriptionLabel', 0, 'Adresse der Kursbeschreibung'), ('DeactivatedLabel', 0, 'Deaktiviert'),
    ('MussTagsLabel', 0, 'Pflicht-Tags'), ('DirectoryBrowserLabel', 0, 'Verzeichnisse'),
    ('PhysicalDirectoryMessage', 0, 'Physische Verzeichnisse'),
    ('VirtualDirectoryMessage', 0, 'Virtuelle Verzeichnisse'), ('DeleteNewsletterLabel', 0, 'Newsletter löschen'),
    ('HideLineNumbersButton', 0, 'Zeilennummern ausblenden'), ('ShowLineNumbersButton', 0, 'Zeilennummern einblenden'),
    ('BrowseLabel', 0, 'Durchsuchen'), ('DownloadLabel', 0, 'Herunterladen'),
    ('ExistedFileQuestion', 0, 'Bestehende Dateien überschreiben?'),
    ('ExistingFileNameLabel', 0, 'Diese Datei besteht schon:'), ('FileManagerLabel', 0, 'Dateiverwaltung'),
    ('MoveFileButton', 0, 'Verschieben'), ('MoveFileCaption', 0, 'Dateien verschieben nach'),
    ('SelectFilesLabel', 0, 'Dateien wählen'), ('UnZipButton', 0, 'Entpacken'),
    ('UnZipCaption', 0, 'ZIP-Datei entpacken'), ('UploadButton', 0, 'Hochladen'), ('ZipButton', 0, 'Packen'),
    ('ZipCaption', 0, 'Dateien als ZIP packen'), ('ZipFileSizeLabel', 0, 'Grösse der ZIP-Datei:'),
    ('DisplayLabel', 0, 'Anzeigen'), ('NextLabel', 0, 'Weiter'), ('ClearTrashLabel', 0, 'Papierkorb leeren'),
    ('DeleteDocumentsLabel', 0, 'Dokumente löschen'),
    ('DeleteDocumentsMessage', 0, 'Sollen die gewählten Dokumente endgültig gelöscht werden?'),
    ('DocumentTrashLabel', 0, 'Papierkorb'), ('RestoreLabel', 0, 'Wiederherstellen'), ('ChangeLabel', 0, 'Ändern'),
    ('DeleteFileLabel', 0, 'Datei löschen'),
    ('DeleteFileMessage', 0, 'Die Datei [filename] ist [anz]-mal verlinkt. Soll sie gelöscht werden?'),
    ('DisableLabel', 0, 'Deaktivieren'), ('DownloadableLabel', 0, 'Herunterladbar'), ('FileLabel', 0, 'Datei'),
    ('FileNameRequiredLabel', 0, 'Bitte eine Datei wählen.'), ('FileTooBig', 0, 'Die Datei ist zu gross.'),
    ('FileUploadLabel', 0, 'Datei hochladen'), ('FlashViewerLabel', 0, 'Flash-Ansicht'),
    ('ImportFilesLabel', 0, 'Dateien importieren'),
    ('LastTagRemoveMessage', 0, 'Das letzte Tag kann nicht entfernt werden.'), ('NewNameButton', 0, 'Neuer Name'),
    ('OverwriteButton', 0, 'Überschreiben'),
    ('OverwriteFileMessage', 0, 'Eine Datei mit diesem Namen besteht schon. Überschreiben?'),
    ('PDFBrowserLabel', 0, 'Im PDF-Browser zeigen'), ('PrintableLabel', 0, 'Druckbar'),
    ('RetrieveInformationFileLabel', 0, 'Dateiinformationen holen'), ('SizeLabel', 0, 'Grösse'),
    ('TagsLabel', 0, 'Tags'), ('TemplatePathIsEmpty', 0, 'Der Vorlagenpfad ist leer.'),
    ('UnusedFilesLabel', 0, 'Unbenutzte Dateien'), ('AddDirectoryOption', 0, 'Verzeichnis hinzufügen'),
    ('AddFileOption', 0, 'Datei hinzufügen'), ('ApplySelectedDirectoryButton', 0, 'Gewähltes Verzeichnis übernehmen'),
    ('ApplySelectedFileButton', 0, 'Gewählte Datei übernehmen'), ('BrowseDirectoryButton', 0, 'Verzeichnis suchen'),
    ('ChooseActionLabel', 0, 'Aktion wählen'), ('DeleteDirectoryOption', 0, 'Verzeichnis löschen'),
    ('DeleteFileOption', 0, 'Datei löschen'), ('DirectoryActionTitle', 0, 'Aktion für die Verzeichnisse'),
    ('DirectoryFoundLabel', 0, 'Verzeichnisse gefunden'), ('FileActionTitle', 0, 'Aktion für die Dateien'),
    ('FileFoundLabel', 0, 'Dateien gefunden'), ('FileNDirectorySearchTitle', 0, 'Dateien und Verzeichnisse suchen'),
    ('LblAskingSkipOrReplace', 0, 'Sollen diese Dateien ersetzt werden? (Abbrechen überspringt sie)'),
    ('LblDeleteCheckboxOption', 0, 'Auch die Datei löschen'),
    ('LblErrorDuringModification', 0, 'Bei der Änderung ist ein Fehler aufgetreten:'),
    ('LblNumberObjectsInQueue', 0, 'Anzahl Objekte:'),
    ('LblNumberSuccessfullProcessedObjects', 0, 'Erfolgreich bearbeitet:'),
    ('LblNumberUnSuccessfullProcessedObjects', 0, 'Nicht bearbeitet:'),
    ('LblReplaceCheckboxOption', 0, 'Bestehende ersetzen'),
    ('LblRequireChooseFile', 0, 'Bitte mindestens ein Objekt wählen.'),
    ('LblRequireCorrectInput', 0, 'Bitte die Eingaben korrigieren:'),
    ('LblRequireInputNewName', 0, 'Bitte einen neuen Namen eingeben.'),
    ('LblRequireSelectFile2Upload', 0, 'Bitte eine Datei zum Hochladen wählen.'),
    ('LblRequireUpload', 0, 'Bitte zuerst eine Datei hochladen.'),
    ('LblResultCheckExistingFile', 0, 'Die Datei {0} besteht schon auf der Seite {1}.'),
    ('LblResultModification', 0, 'Ergebnis der Änderung'),
    ('LblResultModification_AddDir', 0, 'Verzeichnis hinzugefügt:'),
    ('LblResultModification_AddFile', 0, 'Datei hinzugefügt:'),
    ('LblResultModification_DeleteDir', 0, 'Verzeichnis gelöscht.'),
    ('LblResultModification_DeleteFile', 0, 'Datei gelöscht:'),
    ('LblResultModification_NameExisting', 0, 'Dieser Name besteht schon.'),
    ('LblResultModification_RenameDir', 0, 'Verzeichnis umbenannt in:'),
    ('LblResultModification_RenameFile', 0, 'Datei umbenannt in:'),
    ('LblResultModification_ReplaceDir', 0, 'Verzeichnis ersetzt:'),
    ('LblResultModification_ReplaceFile', 0, 'Datei ersetzt:'), ('LblUnknownError', 0, 'Unbekannter Fehler.'),
    ('LblValidateInput_RenameSameParent', 0, 'Ein Objekt mit diesem Namen besteht schon im selben Verzeichnis.'),
    ('LblValidateInput_ReplacementSameParent', 0, 'Das Ersatzobjekt liegt schon im selben Verzeichnis.'),
    ('NewNameLabel', 0, 'Neuer Name'), ('RenameDirectoryOption', 0, 'Verzeichnis umbenennen'),
    ('RenameFileOption', 0, 'Datei umbenennen'), ('ReplaceDirectoryOption', 0, 'Verzeichnis ersetzen'),
    ('ReplaceFileOption', 0, 'Datei ersetzen'), ('SearchResultTitle', 0, 'Suchergebnis'),
    ('SelectOneLabel', 0, 'Bitte wählen'), ('SourceLabel', 0, 'Quelle'), ('TargetLevelLabel', 0, 'Zielebene'),
    ('TargetParentOption', 0, 'Übergeordnete Ebene'), ('TargetSameOption', 0, 'Gleiche Ebene'),
    ('TargetSubOption', 0, 'Untergeordnete Ebene'), ('FileNotFoundLabel', 0, 'Datei nicht gefunden'),
    ('ChooseLabel', 0, 'Wählen'), ('ExistingImageNameLabel', 0, 'Dieses Bild besteht schon'),
    ('ImageCagegoriesLabel', 0, 'Bildkategorien'), ('ImageDeleteMessage', 0, 'Soll das Bild gelöscht werden?'),
    ('ImageUploadLabel', 0, 'Bild hochladen'),
    ('OverwriteImageMessage', 0, 'Ein Bild mit diesem Namen besteht schon. Überschreiben?'),
    ('PhysicalFileErrorLabel', 0, 'Die Datei konnte nicht gespeichert werden.'),
    ('RetrieveInformationLabel', 0, 'Bildinformationen holen'), ('ShowImageNamesButton', 0, 'Bildnamen anzeigen'),
    ('ShowImagesButton', 0, 'Bilder anzeigen'), ('UnusedImagesLabel', 0, 'Unbenutzte Bilder'),
    ('ConfirmDisableImage', 0, 'Soll das Bild deaktiviert werden?'),
    ('ConfirmEnableImage', 0, 'Soll das Bild aktiviert werden?'), ('Disable', 0, 'Deaktivieren'),
    ('Enable', 0, 'Aktivieren'), ('EnabledLabel', 0, 'Aktiv'), ('ImageTooBig', 0, 'Das Bild ist zu gross.'),
    ('JavaUpload_NoChunk', 0, 'Es wurden keine Daten empfangen.'),
    ('JavaUpload_PathNotFound', 0, 'Verzeichnis nicht gefunden:'),
    ('javaupload_devlogerr', 0, 'Fehler beim Hochladen (siehe DevLog, Objekt {0})'),
    ('AppendDataLabel', 0, 'Daten anhängen'), ('BackupFileNameLabel', 0, 'Name der Sicherungsdatei'),
    ('ClearListButton', 0, 'Liste leeren'), ('ExportAndClearLabel', 0, 'Exportieren und leeren'),
    ('ImportButton', 0, 'Importieren'), ('ListLabel', 0, 'Liste'), ('OldVersionsLabel', 0, 'Frühere Versionen'),
    ('OverwriteDataLabel', 0, 'Daten überschreiben'),
    ('ResetListMessage', 0, 'Soll die Liste wirklich geleert werden?'), ('RestoreButton', 0, 'Wiederherstellen'),
    ('UpdateDataLabel', 0, 'Daten aktualisieren'), ('AddDataToContainerButton', 0, 'Daten laden'),
    ('CheckAllButton', 0, 'Alle wählen'), ('ClearCheckAllButton', 0, 'Auswahl aufheben'),
    ('RefreshContent', 0, 'Inhalt aktualisieren'), ('CopyCutMessageLabel2', 0, 'Der Eintrag wurde kopiert.'),
    ('AddFileButton', 0, 'Datei hinzufügen'), ('ConfirmReplaceFileLabel', 0, 'Ersetzen bestätigen'),
    ('DeleteDirectoryButton', 0, 'Verzeichnis löschen'), ('DirectoryReplaceButton', 0, 'Verzeichnis ersetzen'),
    ('FileReplaceButton', 0, 'Datei ersetzen'), ('MessageReplaceFileLabel', 0, 'Soll die Datei ersetzt werden?'),
    ('NewDirectoryLabel', 0, 'Neues Verzeichnis'), ('ParentDirectory', 0, 'Übergeordnetes Verzeichnis'),
    ('SameLevelDirectory', 0, 'Gleiche Ebene'), ('SubDirectory', 0, 'Unterverzeichnis'),
    ('mr_SearchLabel', 0, 'Suchen'), ('public_Directory', 0, 'Öffentliches Verzeichnis'),
    ('ItemAuthorOptionalLabel', 0, 'Autor (optional)'), ('ItemCategoryOptionalLabel', 0, 'Kategorie (optional)'),
    ('ItemDateOptionalLabel', 0, 'Datum (optional)'), ('ItemDescriptionOptionalLabel', 0, 'Beschreibung (optional)'),
    ('ItemLinkOptionalLabel', 0, 'Link (optional)'),
    ('ItemOutputCategoryOptionalLabel', 0, 'Ausgabekategorie (optional)'),
    ('ItemTitleOptionalLabel', 0, 'Titel (optional)'),
    ('DeleteAllNotReferenceMessage', 0, 'Alle nicht verlinkten Dateien löschen'),
    ('ImportAllFileMessage', 0, 'Alle Dateien importieren'), ('IncludeSubFolderLabel', 0, 'Mit Unterverzeichnissen'),
    ('RetrieveDirectionLabel', 0, 'Richtung'), ('RetrieveFileLabel', 0, 'Dateien abgleichen'),
    ('SelectDefaultPageLabel', 0, 'Standardseite wählen'), ('SelectDefaultPartLabel', 0, 'Standardteil wählen'),
    ('SelectPageTargetLabel', 0, 'Zielseite wählen'), ('SelectRetrieveDirectoryLabel', 0, 'Verzeichnis wählen'),
    ('CreateChangeLinkLabel', 0, 'Link erstellen oder ändern'),
    ('ExternalAndEmailLabel', 0, 'Externer Link oder E-Mail'), ('InternalLinkLabel', 0, 'Interner Link'),
    ('TextLabel', 0, 'Text'), ('ChoosePagetypeLabel', 0, 'Seitentyp wählen'), ('NewPageLabel', 0, 'Neue Seite'),
    ('PageTypeLabel', 0, 'Seitentyp'), ('AddNewConditionGroupLabel', 0, 'Neue Bedingungsgruppe'),
    ('AddNewConditionLabel', 0, 'Neue Bedingung'), ('AddNewContactLabel', 0, 'Neuer Kontakt'),
    ('ConditionsLabel', 0, 'Bedingungen'), ('ContactsLabel', 0, 'Kontakte'),
    ('DataSavedSuccessfullyLabel', 0, 'Die Daten wurden gespeichert.'),
    ('DataSavedUnsuccessfullyLabel', 0, 'Die Daten konnten nicht gespeichert werden.'),
    ('FunctionLabel', 0, 'Funktion'), ('GroupLabel', 0, 'Gruppe'),
    ('PersonalizeContentLabel', 0, 'Individueller Inhalt'), ('SelectionFieldsLabel', 0, 'Selektionsfelder'),
    ('ClipBoardCopyButton', 0, 'In die Zwischenablage kopieren'), ('DebugInfoLabel', 0, 'Debug-Info'),
    ('IsNotNullDebugInfoLabel', 0, 'Nur mit Debug-Info'), ('FileLinkLabel', 0, 'Link auf eine Datei'),
    ('LinkFileError', 0, 'Bitte eine Datei wählen.'), ('ConfirmDisableFile', 0, 'Soll die Datei deaktiviert werden?'),
    ('ConfirmEnableFile', 0, 'Soll die Datei aktiviert werden?'),
    ('FileIsInUsed', 0, 'Die Datei wird verwendet und kann nicht gelöscht werden.'),
    ('FormatNotSupportedMessage', 0, 'wird nicht unterstützt.'), ('TheLabel', 0, 'Das Format'),
    ('UploadedLabel', 0, 'wurde hochgeladen.'), ('Status', 0, 'Status'), ('FileCagegoriesLabel', 0, 'Dateikategorien'),
    ('ProductCategoriesButton', 0, 'Produktkategorien'), ('BulkUploadProgressLabel', 0, 'Dateien werden hochgeladen'),
    ('CanceledLabel', 0, 'Abgebrochen'), ('UploadCompleteLabel', 0, 'Hochladen abgeschlossen'),
    ('ImagesUploadLabel', 0, 'Bilder hochladen'), ('NotCategorisedLabel', 0, 'Nicht kategorisiert'),
    ('NotIntegratedLabel', 0, 'Nicht eingebunden'), ('SendLinkLabel', 0, 'Link senden'),
    ('SurveyRenderedByLabel', 0, 'Erstellt mit Renmenex'), ('BuildStatisticsButton', 0, 'Statistik erstellen'),
    ('RenmenexReportLabel', 0, 'Renmenex Berichte'), ('StatisticsLabel', 0, 'Statistik'),
    ('BelmelixPubliLabel', 0, 'Publikationen'),
    ('Belmelix_FakultätForsch_ReportLabel', 0, 'Forschungsprojekte je Fakultät'),
    ('Belmelix_FakultätPubli_ReportLabel', 0, 'Publikationen je Fakultät'),
    ('Belmelix_Forschungsprojekte_ReportLabel', 0, 'Forschungsprojekte'),
    ('Belmelix_Publikationen_Individualthemen_Label', 0, 'Publikationen nach Individualthemen'),
    ('Belmelix_Publikationen_ReportLabel', 0, 'Publikationen'), ('FakultätLabel', 0, 'Fakultät'),
    ('OverviewLabel', 0, 'Übersicht'), ('ProfessurLabel', 0, 'Professur'), ('ReportLabel', 0, 'Bericht'),
    ('YearFromLabel', 0, 'Jahr von'), ('YearLabel', 0, 'Jahrgang'), ('YearToLabel', 0, 'Jahr bis'),
    ('AddressDataWithProfileLabel', 0, 'Adressdaten mit Profil'), ('AllCompanyAddress', 0, 'Alle Firmenadressen'),
    ('AllPersonAddress', 0, 'Alle Personenadressen'), ('CategoryAddressLabel', 0, 'Adressen je Kategorie'),
    ('CompanyContactMailingLabel', 0, 'Firmen und Kontakte (Postversand)'),
    ('CompanyContactPhoneLabel', 0, 'Firmen und Kontakte (Telefon)'),
    ('CompanyMailingLabel', 0, 'Firmen (Postversand)'), ('CompanyPhoneLabel', 0, 'Firmen (Telefon)'),
    ('ContactMailingLabel', 0, 'Kontakte (Postversand)'), ('ContactPhoneLabel', 0, 'Kontakte (Telefon)'),
    ('CreateDateLabel', 0, 'Erstellt am'), ('ModifiedDateLabel', 0, 'Geändert am'),
    ('UnSubscriberLabel', 0, 'Abmeldungen'), ('NewSubscriptionProfileLabel', 0, 'Neue Anmeldungen nach Profil'),
    ('CategoryOverviewLabel', 0, 'Kategorienübersicht'), ('ContactOverviewLabel', 0, 'Kontaktübersicht'),
    ('DetailLabel', 0, 'Detail'), ('IndividualReportsLabel', 0, 'Individuelle Berichte'),
    ('MehrwertJournalAddressLabel', 0, 'Mehrwert-Journal: Adressen'),
    ('MehrwertJournalSubscribeLabel', 0, 'Mehrwert-Journal: Anmeldungen'),
    ('DerinewsAddressDELabel', 0, 'Derinews: Adressen deutsch'),
    ('DerinewsAddressFRLabel', 0, 'Derinews: Adressen französisch'),
    ('DerinewsSubscribeLabel', 0, 'Derinews: Anmeldungen'), ('AddressTypeLabel', 0, 'Adresstyp'),
    ('ArchiveLabel', 0, 'Archiv'), ('CompareLabel', 0, 'Vergleich'), ('Clearable2Label', 0, 'Verrechenbar'),
    ('ClearableLabel', 0, 'Verrechenbar'), ('EmployeeReportLabel', 0, 'Mitarbeiterbericht'),
    ('EmployeeReportOhneKostenLabel', 0, 'Mitarbeiterbericht ohne Kosten'),
    ('ExpenseCustomerReportLabel', 0, 'Spesen je Kunde'), ('ExpenseEmployeeReportLabel', 0, 'Spesen je Mitarbeiter'),
    ('HoursLabel', 0, 'Stunden'), ('HoursValidationErrorMessage', 0, 'Bitte eine gültige Stundenzahl eingeben.'),
    ('NoClearableLabel', 0, 'Nicht verrechenbar'), ('ProjectDurationLabel', 0, 'Projektdauer'),
    ('ProjectLabel', 0, 'Projekt'), ('ProjectReportLabel', 0, 'Projektbericht'),
    ('ProjektSuchenLabel', 0, 'Projekt suchen'), ('ServiceOverviewLabel', 0, 'Dienstleistungsübersicht'),
    ('SubProjectLabel', 0, 'Teilprojekt'), ('WorkReportLabel', 0, 'Arbeitsrapport'),
    ('WorkReportOhneKostenLabel', 0, 'Arbeitsrapport ohne Kosten'), ('CUStatsLabel', 0, 'CU-Statistik'),
    ('CustomerLabel', 0, 'Kunde'), ('DemoLabel', 0, 'Demo'), ('ExternalLabel', 0, 'Extern'),
    ('InstallationLabel', 0, 'Installation'), ('MaintenanceLabel', 0, 'Wartung'), ('ModeLabel', 0, 'Modus'),
    ('OffLabel', 0, 'Aus'), ('UserLevelLabel', 0, 'Benutzerstufe'), ('renmenexLabel', 0, 'Renmenex'),
    ('CampaignLabel', 0, 'Kampagne'), ('DeliveryControllingLabel', 0, 'Versandkontrolle'),
    ('DeliveryTypeLabel', 0, 'Versandart'), ('UpdateDataButton', 0, 'Daten aktualisieren'),
    ('AutoResponderCampaignLabel', 0, 'Autoresponder-Kampagne'), ('BounceLabel', 0, 'Unzustellbar'),
    ('ContactAndCompanyEmailLabel', 0, 'Kontakte und Firmen (E-Mail)'),
    ('ContactAndCompanyMailingLabel', 0, 'Kontakte und Firmen (Postversand)'),
    ('ContactAndCompanyPhoneLabel', 0, 'Kontakte und Firmen (Telefon)'), ('ForwardLabel', 0, 'Weitergeleitet'),
    ('ReceivedLabel', 0, 'Empfangen'), ('StatisticTypeLabel', 0, 'Statistikart'),
    ('CompareNewsletterMessage', 0, 'Bitte mindestens zwei Newsletter zum Vergleich wählen.'),
    ('FilledInLabel', 0, 'Ausgefüllt'), ('RegistrationLabel', 0, 'Anmeldung'), ('BookedLabel', 0, 'Verbucht'),
    ('DefinitelyLabel', 0, 'Definitiv'), ('EmployeeLabel', 0, 'Mitarbeiter'),
    ('ProvisionallyLabel', 0, 'Provisorisch'), ('ContactAllRecipientLabel', 0, 'Alle Empfänger'),
    ('DeliveryAddressLabel', 0, 'Versandadressen'), ('OutboxLabel', 0, 'Absender'),
    ('DienstleistungLabel', 0, 'Dienstleistung'), ('DienstleistungerfassenLabel', 0, 'Dienstleistung erfassen'),
    ('ZeichenLabel', 0, 'Zeichen'), ('AktivLabel', 0, 'Aktiv'),
    ('AlleDienstleistungenLabel', 0, 'Alle Dienstleistungen'), ('BetragLabel', 0, 'Betrag'),
    ('KundeLabel', 0, 'Kunde'), ('KundeSuchenLabel', 0, 'Kunde suchen'), ('VerrechnungLabel', 0, 'Verrechnung'),
    ('CalendarButton', 0, 'Kalender'), ('LeistungsErfassungLabel', 0, 'Leistungserfassung'),
    ('SpesenErfassenLabel', 0, 'Spesen erfassen'), ('ZeitErfassenLabel', 0, 'Zeit erfassen'),
    ('CreateProjectLabel', 0, 'Projekt erstellen'), ('DienstleistungenLabel', 0, 'Dienstleistungen'),
    ('EditProjectLabel', 0, 'Projekt bearbeiten'), ('VerbuchenLabel', 0, 'Verbuchen'),
    ('VerwaltungLabel', 0, 'Verwaltung'), ('DauerbisLabel', 0, 'Dauer bis'),
    ('ProjektVerbuchenLaben', 0, 'Projekt verbuchen'), ('StatusNachLabel', 0, 'Status nach'),
    ('Verbuchen2ErrorMessage', 0, 'Die Einträge konnten nicht verbucht werden.'),
    ('Verbuchen2NoEntriesMessage', 0, 'Es gibt keine Einträge zum Verbuchen.'),
    ('VerbuchenErrorMessage', 0, 'Die Einträge konnten nicht verbucht werden.'),
    ('VerbuchenNoEntriesMessage', 0, 'Es gibt keine Einträge zum Verbuchen.'),
    ('Firma+Zusatzlabel', 0, 'Firma / Zusatz'), ('NextPageButton', 0, 'Nächste Seite'), ('PLZLabel', 0, 'PLZ'),
    ('PreviousPageButton', 0, 'Vorherige Seite'), ('SearchTextLabel', 0, 'Suchbegriff'),
    ('einfachesuchelabel', 0, 'Einfache Suche'), ('erweitertesuchebutton', 0, 'Erweiterte Suche'),
    ('BisLabel', 0, 'bis'), ('CopyProjectButton', 0, 'Projekt kopieren'), ('ProjectNameLabel', 0, 'Projektname'),
    ('CopyEntryButton', 0, 'Eintrag kopieren'), ('DeleteEntryButton', 0, 'Eintrag löschen'),
    ('DeleteReportMessage', 0, 'Soll dieser Eintrag gelöscht werden?'), ('EditEntryButton', 0, 'Eintrag bearbeiten'),
    ('TagestotalLabel', 0, 'Tagestotal'), ('TagesübersichtLabel', 0, 'Tagesübersicht'),
    ('ZeitvonLabel', 0, 'Zeit von'), ('KostenLabel', 0, 'Kosten'), ('NewServiceButton', 0, 'Neue Dienstleistung'),
    ('SaveEntryButton', 0, 'Eintrag speichern'), ('DauervonLabel', 0, 'Dauer von'),
    ('NoProjectLabel', 0, 'Kein Projekt gefunden.'), ('ProjectSearchLabel', 0, 'Projektsuche'),
    ('SaldoLabel', 0, 'Saldo'), ('SuchergebnisseLabel', 0, 'Suchergebnisse'),
    ('SuchfelderausblendenLabel', 0, 'Suchfelder ausblenden'),
    ('SuchfeldereinblendenLabel', 0, 'Suchfelder einblenden'),
    ('AlleProjekteDesKundenZeigenLabel', 0, 'Alle Projekte des Kunden zeigen'),
    ('TotalNichtVerrechnetLabel', 0, 'Total nicht verrechnet'),
    ('ZuletztVerwendeteProjekteZeigenLabel', 0, 'Zuletzt verwendete Projekte zeigen'), ('BeginnLabel', 0, 'Beginn'),
    ('EndeLabel', 0, 'Ende'), ('IstLabel', 0, 'Ist'), ('NewSubProjectButton', 0, 'Neues Teilprojekt'),
    ('SollLabel', 0, 'Soll'), ('SubprojekteLabel', 0, 'Teilprojekte'), ('ZuständigLabel', 0, 'Zuständig'),
    ('AlleSubprojekteAnzeigenButton', 0, 'Alle Teilprojekte anzeigen'), ('DifferenzLabel', 0, 'Differenz'),
    ('ZuletztverwendeteSubprojekteLabel', 0, 'Zuletzt verwendete Teilprojekte'), ('DauerLabel', 0, 'Dauer'),
    ('StaLabel', 0, 'Status'), ('VerLabel', 0, 'Verrechenbar'), ('KontaktpersonLabel', 0, 'Kontaktperson'),
    ('ProjectStatus1Label', 0, 'Aktiv'), ('ProjectStatus2Label', 0, 'Abgeschlossen'),
    ('ErrorLabel', 0, 'Fehler'), ('ProdListSaveLabel', 0, 'Produktliste speichern'),
    ('SaveProdListFail', 0, 'Die Produktliste konnte nicht gespeichert werden.'),
    ('SaveProdListSuccess', 0, 'Die Produktliste wurde gespeichert.'), ('SuccessLabel', 0, 'Erfolg'),
    ('AddAnswerButton', 0, 'Antwort hinzufügen'), ('AddNewFormfieldButton', 0, 'Neues Formularfeld'),
    ('Bottom-DistanceInPixels', 0, 'Abstand unten (Pixel)'), ('CaptchaErrorSite', 0, 'Fehlerseite für das Captcha'),
    ('CheckboxLabel', 0, 'Kontrollkästchen'), ('CheckedLabel', 0, 'Vorgewählt'), ('CurrencyLabel', 0, 'Betrag'),
    ('DecimalLabel', 0, 'Dezimalzahl'), ('DescEqualValueLabel', 0, 'Beschriftung gleich Wert'),
    ('DigitsLabel', 0, 'Ziffern'), ('DropdownListLabel', 0, 'Auswahlliste'),
    ('EMailAddressLabel', 0, 'E-Mail-Adresse'), ('FF_Captcha', 0, 'Captcha'), ('FF_Sendto', 0, 'Senden an'),
    ('FF_Topic', 0, 'Thema'), ('FF_TopicList', 0, 'Themenliste'), ('FieldTypeLabel', 0, 'Feldtyp'),
    ('FieldlabelLabel', 0, 'Feldbeschriftung'), ('FormFieldNameLabel', 0, 'Feldname'), ('Format', 0, 'Format'),
    ('Heading', 0, 'Überschrift'), ('HiddenLabel', 0, 'Verborgen'), ('HorizontalLabel', 0, 'Horizontal'),
    ('IndividualValidateMessage', 0, 'Eigene Fehlermeldung'), ('IntegersLabel', 0, 'Ganze Zahl'),
    ('LengthLabel', 0, 'Länge'), ('MandatoryLabel', 0, 'Pflichtfeld'), ('MandatoryTypeLabel', 0, '(Pflicht, Typ)'),
    ('MaxLengthLabel', 0, 'Maximale Länge'), ('MultipleAnswersLabel', 0, 'Mehrfachantworten'), ('Normal', 0, 'Normal'),
    ('OptionsLabel', 0, 'Optionen'), ('Paragraph', 0, 'Absatz'), ('PlaceholderLabel', 0, 'Platzhalter'),
    ('QuestionDesignLabel', 0, 'Anordnung'), ('RecipientLabel', 0, 'Empfänger'), ('RowsLabel', 0, 'Zeilen'),
    ('SendButtonLabel', 0, 'Beschriftung des Sendeknopfs'), ('Text-Only', 0, 'Nur Text'),
    ('TextBoxLabel', 0, 'Textfeld'), ('Top-DistanceInPixels', 0, 'Abstand oben (Pixel)'),
    ('ValidationLabel', 0, 'Prüfung'), ('VerticalLabel', 0, 'Vertikal'), ('AnswerLabel', 0, 'Antwort'),
    ('CopyQuestionButton', 0, 'Frage kopieren'), ('DetailQuestionLabel', 0, 'Detailfrage'),
    ('MatrixCheckboxLabel', 0, 'Matrix mit Kontrollkästchen'), ('MatrixNameLabel', 0, 'Name der Matrix'),
    ('MatrixOptionLabel', 0, 'Matrix mit Optionsfeldern'), ('MaxAnswersLabel', 0, 'Höchstzahl Antworten'),
    ('MinAnswersLabel', 0, 'Mindestzahl Antworten'), ('NewAnswerButton', 0, 'Neue Antwort'),
    ('NewQuestionButton', 0, 'Neue Frage'), ('NumberOptionalLabel', 0, 'Nummer (optional)'),
    ('OptionFieldLabel', 0, 'Optionsfeld'), ('PointsLabel', 0, 'Punkte'), ('QuestionLabel', 0, 'Frage'),
    ('QuestionTypeLabel', 0, 'Fragetyp'), ('QuestionsLabel', 0, 'Fragen'), ('TextAnswerLabel', 0, 'Textantwort'),
    ('TextBoxAnswerLabel', 0, 'Mit Textfeld'), ('FileManager_CheckinDocument', 0, 'Dokument einchecken'),
    ('DuplicateInputAlert', 0, 'Dieser Wert ist schon vorhanden'), ('EMailMandatoryLabel', 0, 'E-Mail (Pflicht)'),
    ('AddColumnButton', 0, 'Spalte hinzufügen'), ('AddRowButton', 0, 'Eintrag hinzufügen'),
    ('ApplyFilterButton', 0, 'Filter anwenden'), ('FileDirectoryUploadButton', 0, 'Verzeichnis hochladen'),
    ('FileUploadButton', 0, 'Dateien hochladen'), ('ImageUploadButton', 0, 'Bilder importieren'),
    ('ImportExportButton', 0, 'Import / Export'), ('LoadButton', 0, 'Laden'), ('MasterCategories', 0, 'Kategorien'),
    ('NoTemplate', 0, 'Keine Vorlage'), ('ResetAllFiltersButton', 0, 'Alle Filter zurücksetzen'),
    ('SelectDataButton', 0, 'Daten wählen'), ('DefaultImageTagLabel', 0, 'Bild'),
    ('LibraryDeleteQuestion', 0, 'Soll dieser Eintrag gelöscht werden?'), ('LibraryTrashLabel', 0, 'Papierkorb'),
    ('AddCategoriesButton', 0, 'Kategorien hinzufügen'), ('ArticleDataLabel', 0, 'Artikeldaten'),
    ('ArticleDescriptionLabel', 0, 'Artikelbeschreibung'), ('HeaderErrorMessage', 0, 'Bitte die Eingaben prüfen:'),
    ('NewButton', 0, 'Neu'), ('NewFileLabel', 0, 'Neue Datei'), ('NewLabel', 0, 'Neu'),
    ('NotAvailableLabel', 0, 'Nicht lieferbar'), ('ProductNameLabel', 0, 'Produktname'),
    ('RetailCodeLabel', 0, 'Handelscode'), ('SpecialOfferPriceLabel', 0, 'Aktionspreis'),
    ('OrderLowQuantitySurchargeLabel', 0, 'Mindermengenzuschlag'), ('OrderShippingCostsLabel', 0, 'Versandkosten'),
    ('ArticleLabel', 0, 'Artikel'), ('ProductAdministrationLabel', 0, 'Produktverwaltung'),
    ('ProductPoolLabel', 0, 'Produktpool'), ('ScalePriceLabel', 0, 'Staffelpreise'),
    ('ProductPropertiesLabel', 0, 'Produkteigenschaften'), ('ManageCategoryLabel', 0, 'Kategorien verwalten'),
    ('CreateMutatePoolLabel', 0, 'Pool erstellen oder ändern'), ('NewPoolButton', 0, 'Neuer Pool'),
    ('PoolLabel', 0, 'Pool'), ('PoolNrLabel', 0, 'Pool-Nr.'), ('ProductInfoLabel', 0, 'Produktinfo'),
    ('SearchPoolLabel', 0, 'Pool suchen'), ('IntValidationErrorMessage', 0, 'Bitte eine ganze Zahl eingeben.'),
    ('TaxRateLabel', 0, 'Steuersatz');
-- the month names of the back end's date lists (013 ArchiveNewsletter, ImageDialog, fileupload), the picture of an image
-- field without an image (039, an image source), the workflow log's line of a failed newsletter send (005 SendNewsletter),
-- the address of the survey page's "made with" link (019 SurveyPage; the maker's address as 021's CUSoap names it), and
-- the English rows of the project states (033) and the list loading messages (039)
INSERT INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('Month1Label', 0, 'Januar'), ('Month1Label', 3, 'January'), ('Month2Label', 0, 'Februar'), ('Month2Label', 3, 'February'),
    ('Month3Label', 0, 'März'), ('Month3Label', 3, 'March'), ('Month4Label', 0, 'April'), ('Month4Label', 3, 'April'),
    ('Month5Label', 0, 'Mai'), ('Month5Label', 3, 'May'), ('Month6Label', 0, 'Juni'), ('Month6Label', 3, 'June'),
    ('Month7Label', 0, 'Juli'), ('Month7Label', 3, 'July'), ('Month8Label', 0, 'August'), ('Month8Label', 3, 'August'),
    ('Month9Label', 0, 'September'), ('Month9Label', 3, 'September'), ('Month10Label', 0, 'Oktober'), ('Month10Label', 3, 'October'),
    ('Month11Label', 0, 'November'), ('Month11Label', 3, 'November'), ('Month12Label', 0, 'Dezember'), ('Month12Label', 3, 'December'),
    ('CUNoImage', 0, 'data:image/svg+xml,<svg xmlns=''http://www.w3.org/2000/svg'' width=''90'' height=''70''><rect width=''90'' height=''70'' fill=''lightgrey''/><text x=''45'' y=''39'' font-size=''11'' text-anchor=''middle''>Kein Bild</text></svg>'),
    ('CUNoImage', 3, 'data:image/svg+xml,<svg xmlns=''http://www.w3.org/2000/svg'' width=''90'' height=''70''><rect width=''90'' height=''70'' fill=''lightgrey''/><text x=''45'' y=''39'' font-size=''11'' text-anchor=''middle''>No image</text></svg>'),
    ('NewsletterFriendlyErrorMessage', 0, 'Der Newsletter konnte nicht versandt werden.'),
    ('NewsletterFriendlyErrorMessage', 3, 'The newsletter could not be sent.'),
    ('RenmenexURLLabel', 0, 'http://www.renmenex.net/'), ('RenmenexURLLabel', 3, 'http://www.renmenex.net/'),
    ('ProjectStatus1Label', 3, 'Active'), ('ProjectStatus2Label', 3, 'Completed'),
    ('LoadDataMessage0', 3, 'The data has been loaded.'), ('LoadDataMessage1', 3, 'No procedure is given for this list.'),
    ('LoadDataMessage2', 3, 'A database error occurred while loading the data.'), ('LoadDataMessage3', 3, 'No data was found.');
-- end 016
-- 005 Renmenex.ContentUpdate: settings the core reads, the object classes and their properties, the root
-- object with a web and its start page, the class events, the registered workflow tasks (task ids: 0 Start as
-- Workflow.StartTask finds it, 23 the newsletter delivery as Task.IsNewsletterDeliveryTask knows it; taskname
-- names the class Renmenex.ContentUpdate.<Taskname> unless processname names the type) and a default workflow.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES
    ('DefaultLanguage', '0'), ('UsingDevLog', '1'), ('UsingObjHistory', '1'), ('ShowPartHistory', '1'), ('NewsletterStartControl', '0'),
    ('ObjectEvents', 'true'), ('webpath', '@RUN@/sites/root/'), ('FileStore', '0');
INSERT INTO OBJ_CLASS (obj_class_id, classname) VALUES
    (0, 'Root'), (1, 'Web'), (2, 'Rubric'), (3, 'Page'), (4, 'Container'), (5, 'Field'), (6, 'Image'),
    (7, 'ObjectSet'), (8, 'Trash'), (9, 'File'), (10, 'Thread'), (11, 'Entry'), (12, 'Link'), (14, 'DateField'),
    (21, 'Delivery'), (22, 'Outbox'), (23, 'Mail'), (24, 'Archiv'), (25, 'Course'), (31, 'Contact'),
    (40, 'RSSFeed'), (43, 'Survey'), (44, 'Question'), (45, 'Answer'), (50, 'HOPN'), (54, 'Form'),
    (61, 'Statistic'), (62, 'CUS_DOWNLOAD'), (63, 'CUS_KAMPAGNE'), (64, 'Report'), (65, 'Video'),
    (71, 'Product'), (72, 'ProductCategory'), (73, 'ProductDownloadType'), (74, 'ProductList'), (75, 'ContactVoting'),
    (76, 'ProdImage'), (80, 'SearchIndex'), (90, 'Blog'), (91, 'BlogPage'), (92, 'Author'), (93, 'Theme'),
    (94, 'BlogTag'), (95, 'ContentPageList'), (96, 'EventList'), (101, 'ContentField'), (102, 'AttribText'),
    (103, 'Label'), (300, 'Area');
-- A property field has the id that the code's SQL and 003's PropHelper give it (the first, where a name stands twice);
-- the fields the code names only by name are numbered from 1001 on.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (0, 'Caption'), (1, 'Value'), (34, 'Description'), (20, 'Filename'), (4, 'Path'), (25, 'TemplatePath'),
    (46, 'ContainerType'), (17, 'Archive'), (84, 'Points');
UPDATE sqlite_sequence SET seq = 1000 WHERE name = 'OBJ_PROP_FIELD';
INSERT INTO OBJ_PROP_FIELD (propertyname) VALUES ('UrlRewrite');
-- Caption and Description per language for every class; the others one value for all languages.
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT obj_class_id, 0, 0, 1 FROM OBJ_CLASS UNION ALL SELECT obj_class_id, 34, 0, 1 FROM OBJ_CLASS;
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (5, 1, 0, 1), (44, 1, 0, 1), (45, 1, 0, 1), (45, 84, 1, 1), (6, 20, 1, 1), (9, 20, 1, 1),
    (1, 4, 1, 1), (1, 25, 1, 1), (3, 4, 1, 1), (3, 25, 1, 1), (3, 17, 1, 1), (4, 46, 1, 1);
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT c.id, f.obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD f, (SELECT 1 AS id UNION ALL SELECT 3) c WHERE f.propertyname = 'UrlRewrite';
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (1, 'Root', 0, 'Root'), (2, 'Web', 1, 'Web'), (3, 'index', 3, 'Startseite');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1, 0, 0, 'Root'), (2, 0, 0, 'Web'), (2, 4, 0, '/'), (3, 0, 0, 'Startseite'), (3, 0, 3, 'Home');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1, 2, 1, 3, 1), (2, 3, 1, 3, 1);
INSERT INTO EVENT (event_id, eventname, class_id) VALUES
    (1, 'Save', 3), (2, 'Publish', 3), (3, 'Create', 3), (4, 'Delete', 3),
    (5, 'Save', 4), (6, 'Publish', 4), (7, 'Create', 4), (8, 'Delete', 4),
    (9, 'Save', 23), (10, 'Publish', 23);
-- 'switch' as the workflow editor spells it (a step with Yes and No connectors); its class Switch is found by the name.
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption) VALUES
    (0, 'Start', NULL, 'Escalation (minutes)', NULL), (99, 'End', NULL, NULL, NULL),
    (1, 'switch', NULL, NULL, NULL), (2, 'Pause', NULL, 'Days', 'Hours'), (3, 'DataCheck', NULL, 'Procedure', NULL),
    (4, 'StartWorkflow', NULL, 'Object', 'Event'), (5, 'Active', NULL, NULL, NULL), (6, 'AddRelation', NULL, 'Parent', NULL),
    (7, 'RemoveAllRelations', NULL, NULL, NULL), (8, 'NewsletterArchive', NULL, NULL, NULL),
    (9, 'Archive', 'Renmenex.ContentUpdate.Archive', NULL, NULL), (10, 'ArchiveByDate', NULL, NULL, NULL),
    (11, 'Delete', NULL, NULL, NULL), (12, 'DeleteObject', NULL, NULL, NULL), (13, 'DeleteObjFiles', NULL, NULL, NULL),
    (14, 'Lock', NULL, NULL, NULL), (15, 'Unlock', NULL, NULL, NULL), (16, 'ObjectStatusSet', NULL, 'Status', NULL),
    (17, 'SetCaption', NULL, NULL, NULL), (18, 'SetProperty', NULL, 'Source', 'Target'), (19, 'SetSurvey', NULL, NULL, NULL),
    (20, 'CreateContentTemplate', NULL, NULL, NULL), (21, 'ShadowCopy', NULL, 'List', NULL),
    (22, 'Publish', NULL, 'Objects', 'Webs'), (23, 'StartDelivery', 'Renmenex.ContentUpdate.SendNewsletter', NULL, NULL),
    (24, 'PublishExtended', NULL, 'Objects', 'Webs'), (25, 'PageDelete', NULL, NULL, NULL),
    (26, 'SynchronizeFile', NULL, NULL, NULL), (27, 'RetrieveFileInformation', NULL, NULL, NULL),
    (28, 'RetrieveFileExtended', NULL, NULL, NULL), (29, 'CleanUpIntranetFiles', NULL, NULL, NULL),
    (30, 'GenerateResourceFile', NULL, NULL, NULL), (31, 'DataExchange', NULL, NULL, NULL),
    (32, 'SyncReferenceObject', NULL, NULL, NULL), (33, 'ProductData', NULL, NULL, NULL),
    (34, 'SendTestNewsletter', NULL, NULL, NULL), (35, 'CreateNewsletter', NULL, NULL, NULL),
    (36, 'StartWokflow', NULL, NULL, NULL), (37, 'CreateLessonLetters', NULL, NULL, NULL),
    (38, 'ArchiveNewsletterPdf', NULL, NULL, NULL), (39, 'ExpirationMailer', NULL, NULL, NULL),
    (40, 'SendMail', NULL, 'Recipient', 'Subject'), (42, 'SendMessage', NULL, 'Role', 'Subject'),
    (43, 'FavoritesRemarks', NULL, NULL, NULL), (44, 'XmlExport', NULL, NULL, NULL), (45, 'XmlImport', NULL, NULL, NULL),
    (46, 'XmlReader', NULL, 'Program', NULL), (47, 'RunSQL', NULL, NULL, NULL), (48, 'SendRequest', NULL, 'Url', NULL),
    (49, 'PdfBatchConvert', NULL, NULL, NULL), (50, 'ImportAddress', NULL, NULL, NULL), (51, 'SendNewsletter', NULL, NULL, NULL);
-- The administrator: login admin / admin (role 10, which Identity.IsAdmin checks).
INSERT INTO ROLE (role_id, rolename, status) VALUES (10, 'Administrator', 1), (2, 'Editor', 1);
INSERT INTO [USER] (user_id, username, password, fk_language_id, fk_contentlanguage_id) VALUES (1, 'admin', 'admin', 0, 0);
INSERT INTO CU_CONTACT (contact_id, username, password, role_id, UILanguage_id, ContentLanguage_id, Status, Active,
    partadmin, imageadmin, fileadmin, setExecutable, internal, deletePage)
    VALUES (1, 'admin', 'admin', 10, 0, 0, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO CU_CONTACT_USER (contact_id, user_id, status) VALUES (1, 1, 1);
INSERT INTO WORKFLOW (workflow_id, name, hourly, active) VALUES (1, 'Standard', 0, 1);
INSERT INTO WORKFLOW_TASK (workflow_task_id, workflow_id, task_id, stepnr, caption, connector0) VALUES
    (1, 1, 0, 1, 'Start', 2), (2, 1, 99, 2, 'End', 0);
-- The web's template folder (Web.TemplatePath: export, import and publishing of its pages).
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (2, 25, 0, '/templates/');
-- Publishing (task Publish): a web's TemplateServer (the site that renders its pages' templates) and
-- TransferProtocol (FTP, SMB: into the folder of its Path, WS), a page's Filename.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (11, 'TemplateServer'), (6, 'TransferProtocol');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (1, 11, 1, 1), (1, 6, 1, 1), (3, 20, 1, 1);
-- Archiving (task Archive): an entry of a list names its archive list in Archive, as a page does.
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (4, 17, 1, 1);
-- Task ArchiveByDate reads the date of an entry's date field (class 14) from its Value.
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (14, 1, 1, 1);
-- A newsletter (class 23, tasks SendNewsletter, ArchiveNewsletterPdf): its template (044's property Template), sender,
-- subject per language, and whether its news are matched by category (Categories 1).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (74, 'Sender'), (60, 'Subject'), (72, 'Categories');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 23, obj_prop_field_id, CASE propertyname WHEN 'Subject' THEN 0 ELSE 1 END, 1 FROM OBJ_PROP_FIELD
    WHERE propertyname IN ('Sender', 'Subject', 'Categories')
    UNION ALL SELECT 23, 14, 1, 1;
-- Tasks XmlExport and XmlImport: the node a list, entry or field is written to and read from, and how it refers to others.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (253, 'XMLOutNode'), (250, 'XMLInNode'), (258, 'XMLObjRef'), (254, 'XMLOutReference');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT c.id, f.obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD f, (SELECT 4 AS id UNION ALL SELECT 5 UNION ALL SELECT 7) c
    WHERE f.propertyname IN ('XMLOutNode', 'XMLInNode', 'XMLObjRef', 'XMLOutReference');
-- Task PageDelete: the folder of the back end where it keeps a gzipped copy of each file it takes off a web.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('PageDeleteArchivePath', '/PageDeleteArchive');
-- Task ShadowCopy: a field of a central list's master entry names in ShadowCopyReference the field of the original
-- entry whose value its shadow copy takes.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (103, 'ShadowCopyReference');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 5, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'ShadowCopyReference';
-- The installation's client (Utility.GetClientIdFromCuSetting).
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('client_id', '0');
-- Task ExpirationMailer (trial accounts): its settings objects, loaded by name: "trialfrom_expiredaylist" holds one
-- reminder per day count (a mail 7 days before a login topic's valid_to), "TRIALForm_eMail_ExpireInfo" the sender and
-- the default subject and text, "productlist" the product (article name) of each login topic; the subscription status
-- of a trial in the languages 0 and 3 (the mailer reads English, 3).
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (5801, 'trialfrom_expiredaylist', 4, 'trialfrom_expiredaylist'), (5802, 'expire7', 4, 'expire7'),
    (5803, 'TRIALForm_DayBeforeExpire', 5, 'TRIALForm_DayBeforeExpire'), (5804, 'EMail_Subject', 5, 'EMail_Subject'),
    (5805, 'EMail_Text', 5, 'EMail_Text'), (5806, 'TRIALForm_eMail_ExpireInfo', 4, 'TRIALForm_eMail_ExpireInfo'),
    (5807, 'EMail_Alias', 5, 'EMail_Alias'), (5808, 'EMail_Sender', 5, 'EMail_Sender'),
    (5809, 'EMail_Subject', 5, 'EMail_Subject'), (5810, 'EMail_Text', 5, 'EMail_Text'),
    (5811, 'productlist', 4, 'productlist'), (5812, 'product1', 4, 'product1'),
    (5813, 'product_CatTopicId', 5, 'product_CatTopicId'), (5814, 'product_articlename', 5, 'product_articlename');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 5801, 1, 3, 90), (5801, 5802, 1, 3, 1), (5802, 5803, 1, 3, 1), (5802, 5804, 1, 3, 2), (5802, 5805, 1, 3, 3),
    (2, 5806, 1, 3, 91), (5806, 5807, 1, 3, 1), (5806, 5808, 1, 3, 2), (5806, 5809, 1, 3, 3), (5806, 5810, 1, 3, 4),
    (2, 5811, 1, 3, 92), (5811, 5812, 1, 3, 1), (5812, 5813, 1, 3, 1), (5812, 5814, 1, 3, 2);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (5801, 5803, 1, 0, '7'), (5802, 5804, 1, 0, 'LongText'), (5803, 5805, 1, 0, 'LongText'), (5804, 5807, 1, 0, 'LongText'),
    (5805, 5808, 1, 0, 'LongText'), (5806, 5809, 1, 0, 'LongText'), (5807, 5810, 1, 0, 'LongText'), (5808, 5813, 1, 0, '1'),
    (5809, 5814, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (5802, 'Ihr Testzugang läuft bald ab'),
    (5803, 'Guten Tag [AccountUserName]
Ihr Testzugang [ShortAccountTypeInformation] ([AccountStatus]) vom [AccountValidityFrom] gilt bis [AccountValidityTo].'),
    (5804, 'Renmenex'), (5805, 'noreply@example.com'), (5806, 'Ihr Testzugang'),
    (5807, 'Ihr Testzugang läuft in [DaysUntilExpire] Tagen ab.'), (5809, 'Newsletter Test');
INSERT INTO NL_SUBSCRIBESTATUS (subscribestatus_id, fk_language_id, subscribestatus) VALUES (1, 0, 'Test'), (1, 3, 'Trial');
-- The workflow monitor's default escalation of a Start step without minutes.
INSERT INTO WFMon_Setting (Setting_Key, Setting_Value) VALUES ('DefaultEscalationMinutes', '60');
-- end 005

-- 036 Renmenex.Contact: salutations and a title (German 0, English 3; salutation_id 0 is the greeting of contacts
-- without one), the newsletter categories and topics the forms offer, a single and a double opt-in form, and two
-- contacts with their subscriptions (Anna: newsletter "Produkte" and events "Seminare"; Ben, her colleague, linked
-- as her child contact: "Messen").
INSERT INTO NL_SALUTATION (salutation_id, fk_language_id, salutation, salutationX, salutation_text, fk_sex_id, position) VALUES
    (0, 0, '', '', 'Sehr geehrte Damen und Herren', 0, 0), (0, 3, '', '', 'Dear Sir or Madam', 0, 0),
    (1, 0, 'Herr', 'Herren', 'Sehr geehrter Herr', 1, 1), (1, 3, 'Mr', 'Messrs', 'Dear Mr', 1, 1),
    (2, 0, 'Frau', 'Frauen', 'Sehr geehrte Frau', 2, 2), (2, 3, 'Ms', 'Mses', 'Dear Ms', 2, 2);
INSERT INTO NL_TITLE (title_id, fk_language_id, title) VALUES (1, 0, 'Dr.'), (1, 3, 'Dr.');
INSERT INTO NL_SEX (sex_id, fk_language_id, sex, sex_abbr, fk_sexidentifier_id) VALUES
    (1, 0, 'männlich', 'm', 1), (1, 3, 'male', 'm', 1), (2, 0, 'weiblich', 'w', 2), (2, 3, 'female', 'f', 2);
INSERT INTO NL_COUNTRY (country_id, fk_language_id, country, country_code, ISOA2, ISOA3, position) VALUES
    (1, 0, 'Schweiz', 'CH', 'CH', 'CHE', 2), (1, 3, 'Switzerland', 'CH', 'CH', 'CHE', 2),
    (2, 0, 'Deutschland', 'DE', 'DE', 'DEU', 1), (2, 3, 'Germany', 'DE', 'DE', 'DEU', 1);
-- the statuses the code sets, read in the rows' order (036 ContactStates): the address editor's default, its third
-- entry (AddressControl SelectedIndex = 2), is the active status 3
INSERT INTO NL_CONTACTSTATUS (contactstatus_id, fk_language_id, contactstatus) VALUES
    (200, 0, 'Ersetzt'), (200, 3, 'Replaced'),
    (2, 0, 'Bestätigung ausstehend'), (2, 3, 'Confirmation pending'), (3, 0, 'Aktiv'), (3, 3, 'Active'),
    (9, 0, 'Abgemeldet (vom Kontakt)'), (9, 3, 'Unsubscribed (by the contact)'),
    (10, 0, 'Abgemeldet'), (10, 3, 'Unsubscribed');
INSERT INTO NL_MailFormat (mailformat_id, mailformat) VALUES (1, 'HTML'), (2, 'Text');
INSERT INTO NL_MEDIA (media_id, media, position) VALUES (1, 'E-Mail', 1), (2, 'Post', 2);
INSERT INTO NL_CONTACTTYPE (contact_type_id, fk_language_id, type) VALUES
    (1, 0, 'Person'), (1, 3, 'Person'), (2, 0, 'Firma'), (2, 3, 'Company');
INSERT INTO NL_CATEGORIES (categories_id, fk_language_id, categories, type, position) VALUES
    (1, 0, 'Newsletter', 1, 1), (1, 3, 'Newsletter', 1, 1), (2, 0, 'Veranstaltungen', 1, 2), (2, 3, 'Events', 1, 2);
INSERT INTO NL_TOPICS (topics_id, fk_language_id, topics, position) VALUES
    (1, 0, 'Produkte', 1), (1, 3, 'Products', 1), (2, 0, 'Messen', 2), (2, 3, 'Fairs', 2),
    (3, 0, 'Seminare', 3), (3, 3, 'Seminars', 3);
INSERT INTO NL_CATEGORIES_TOPICS (categories_topics_id, fk_categories_id, fk_topics_id, position) VALUES
    (1, 1, 1, 1), (2, 2, 2, 2), (3, 2, 3, 3);
INSERT INTO NL_FORM (form_id, formName, optIn, status, publicForm) VALUES
    (1, 'Newsletter-Anmeldung', 1, 1, 1), (2, 'Anmeldung mit Bestätigung (Double-Opt-In)', 2, 1, 1);
INSERT INTO NL_FORMFIELD (formfield_id, formfield, param_type, fk_panel_id, position) VALUES
    (1, 'SalutationID', 'int', 1, 1), (2, 'FirstName', 'string', 1, 2), (3, 'SurName', 'string', 1, 3),
    (4, 'Email', 'string', 3, 4), (5, 'Company', 'string', 2, 5), (6, 'City', 'string', 2, 6);
INSERT INTO NL_FORM_FORMFIELD (fk_form_id, fk_formfield_id, visible, obligatory, position) VALUES
    (1, 1, 1, 0, 1), (1, 2, 1, 1, 2), (1, 3, 1, 1, 3), (1, 4, 1, 1, 4), (1, 5, 0, 0, 5), (1, 6, 1, 0, 6),
    (2, 2, 1, 1, 1), (2, 3, 1, 1, 2), (2, 4, 1, 1, 3);
INSERT INTO NL_CONTACT (contact_id, fk_salutation_id, firstname, surname, email, fk_language_id, username, password, code,
    company, city, postalcode, countrycode, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) VALUES
    (1, 2, 'Anna', 'Muster', 'anna.muster@example.com', 0, 'anna', 'Anna2024', 'k3v9x2m7q1', 'Muster AG', 'Bern', '3000', '1', 3, 1, 1),
    (2, 1, 'Ben', 'Beispiel', 'ben.beispiel@example.com', 3, 'ben', 'Ben2024', 'p8d4w6z2r5', 'Muster AG', 'Bern', '3000', '1', 3, 1, 1);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id) VALUES
    (1, 1, 1, 1), (1, 3, 1, 1), (2, 2, 1, 1);
INSERT INTO NL_RELATION (parent_contact_id, child_contact_id) VALUES (1, 2);
-- the start page (005's object 3) offers all three topics on its registration form, "Produkte" preselected
INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) VALUES (3, 1, 1), (3, 2, 0), (3, 3, 0);
-- the double opt-in form's notification rule (form type 1, a form): its mail reports the events topics
INSERT INTO CONT_Data_ContactNotificationRule (CONT_Data_ContactNotificationRule_id, fk_form_id, fk_FormType_id,
    EMailSenderAddress, EMailSubject) VALUES (1, 2, 1, 'newsletter@example.com', 'Ihre Anmeldung');
INSERT INTO CONT_Data_ContactNotificationRuleCategoriesTopics (fk_ContactNotificationRule_id, fk_categories_topics_id,
    fk_RuleAction_id) VALUES (1, 2, 1), (1, 3, 1);
-- CRM lookup lists: one business unit, activity types (super type 0 activities, 1 offers' follow-ups), states,
-- a project type, offer types and a document type (the contact's files, object set "Dokumente"; showfields: how many
-- fields and dates of its master container DocumentInfo shows as columns).
INSERT INTO CR_BUSINESSUNIT (businessunit_id, fk_language_id, unitname) VALUES (1, 0, 'Allgemein'), (1, 3, 'General');
INSERT INTO CR_ACTIVITYTYPE (activitytype_id, fk_language_id, activitytype, super_type) VALUES
    (1, 0, 'Telefonat', 0), (1, 3, 'Phone call', 0), (2, 0, 'Besuch', 0), (2, 3, 'Visit', 0);
INSERT INTO CR_ACTIVITYSTATUS (activitystatus_id, fk_language_id, statusname, color) VALUES
    (1, 0, 'offen', 'red'), (1, 3, 'open', 'red'), (2, 0, 'erledigt', 'green'), (2, 3, 'done', 'green');
INSERT INTO CR_PROJECTTYPE (projecttype_id, businessunit_id, projecttype) VALUES (1, 1, 'Beratung');
INSERT INTO CR_OFFERTTYPE (offerttype_id, fk_language_id, typename) VALUES (1, 0, 'Angebot'), (1, 3, 'Quotation');
INSERT INTO CR_DOCUMENTTYPE (ID, fk_language_id, caption, objectsetname, showfields) VALUES
    (1, 0, 'Dokumente', 'Dokumente', '3'), (1, 3, 'Documents', 'Dokumente', '3');
-- the send intervals and hours a course subscriber chooses from
INSERT INTO NL_COURSE_INTERVAL (interval_id, fk_language_id, description, days) VALUES
    (1, 0, 'täglich', 1), (1, 3, 'daily', 1), (2, 0, 'wöchentlich', 7), (2, 3, 'weekly', 7);
INSERT INTO NL_COURSE_HOUR (hour_id, fk_language_id, description) VALUES
    (1, 0, '08:00'), (1, 3, '8 am'), (2, 0, '18:00'), (2, 3, '6 pm');
-- the form masks' captions (Renmenex.Contact.Labelling, German 0, English 3; the keys as the code reads them): the
-- address screens' panel headings, grid headers, relation search and messages (001 AddressControl, ContactOverviewControl,
-- ChangePosition, contactCategoriesSearchControl, ChangePassword, 039's contact block), the field captions and validator
-- texts of the address screens and public forms (019), the field list and labelling screens (FieldsList, LabellingAddress;
-- dgdHeader1 heads the visible check box there and the label text here), the CRM's texts and the names of the three
-- expense kinds (ExpensesLabelAdmin edits them), and the field labels of 019's notification mails.
INSERT INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES
    ('pnlPerson', 0, 'Person'), ('pnlPerson', 3, 'Person'), ('pnlAddress', 0, 'Adresse'), ('pnlAddress', 3, 'Address'),
    ('pnlContact', 0, 'Kontakt'), ('pnlContact', 3, 'Contact'), ('pnlInfo', 0, 'Info'), ('pnlInfo', 3, 'Info'),
    ('pnlEmployee', 0, 'Mitarbeitende'), ('pnlEmployee', 3, 'Employees'),
    ('pnlSubcompany', 0, 'Tochterfirmen'), ('pnlSubcompany', 3, 'Subsidiaries'),
    ('pnlParentcompany', 0, 'Mutterfirma'), ('pnlParentcompany', 3, 'Parent company'),
    ('pnlCompany', 0, 'Arbeitgeber'), ('pnlCompany', 3, 'Employer'), ('pnlPanel', 0, 'Bereiche'), ('pnlPanel', 3, 'Sections'),
    ('grdID', 0, 'ID'), ('grdID', 3, 'ID'), ('ContactID', 0, 'Kontakt-ID'), ('ContactID', 3, 'Contact ID'),
    ('Username', 0, 'Benutzername'), ('Username', 3, 'User name'),
    ('lblRelation', 0, 'Den Kontakt suchen, zu dem die Beziehung erstellt wird:'), ('lblRelation', 3, 'Find the contact to relate to:'),
    ('lblRelationContactID', 0, 'Kontakt-ID'), ('lblRelationContactID', 3, 'Contact ID'),
    ('lblRelationSurname', 0, 'Nachname'), ('lblRelationSurname', 3, 'Last name'),
    ('lblRelationFirstname', 0, 'Vorname'), ('lblRelationFirstname', 3, 'First name'),
    ('lblRelationEmail', 0, 'E-Mail'), ('lblRelationEmail', 3, 'E-mail'),
    ('messageSearchID', 0, 'Es wurde kein Kontakt gefunden.'), ('messageSearchID', 3, 'No contact was found.'),
    ('messageDelete', 0, 'Der Kontakt wurde gelöscht.'), ('messageDelete', 3, 'The contact has been deleted.'),
    ('SalutationID', 0, 'Anrede'), ('SalutationID', 3, 'Salutation'), ('adrJob', 0, 'Funktion'), ('adrJob', 3, 'Job title'),
    ('Address1', 0, 'Adresse'), ('Address1', 3, 'Address'), ('Address2', 0, 'Adresszusatz'), ('Address2', 3, 'Address line 2'),
    ('PostBox', 0, 'Postfach'), ('PostBox', 3, 'PO box'), ('CountryCode', 0, 'Land'), ('CountryCode', 3, 'Country'),
    ('PostalCode', 0, 'PLZ'), ('PostalCode', 3, 'Postcode'), ('Region', 0, 'Region'), ('Region', 3, 'Region'),
    ('adrDistrict', 0, 'Bezirk'), ('adrDistrict', 3, 'District'),
    ('adrSupplementID1', 0, 'Zusatz 1'), ('adrSupplementID1', 3, 'Supplement 1'),
    ('adrSupplementID2', 0, 'Zusatz 2'), ('adrSupplementID2', 3, 'Supplement 2'),
    ('adrSupplementID3', 0, 'Zusatz 3'), ('adrSupplementID3', 3, 'Supplement 3'),
    ('adrSupplementID4', 0, 'Zusatz 4'), ('adrSupplementID4', 3, 'Supplement 4'),
    ('Phone', 0, 'Telefon'), ('Phone', 3, 'Phone'), ('PhoneCompany', 0, 'Telefon Firma'), ('PhoneCompany', 3, 'Company phone'),
    ('Mobile', 0, 'Mobiltelefon'), ('Mobile', 3, 'Mobile'), ('Fax', 0, 'Fax'), ('Fax', 3, 'Fax'),
    ('Password', 0, 'Passwort'), ('Password', 3, 'Password'),
    ('PasswordCheck', 0, 'Passwort bestätigen'), ('PasswordCheck', 3, 'Confirm password'),
    ('Captcha', 0, 'Sicherheitscode'), ('Captcha', 3, 'Security code'),
    ('butSave', 0, 'Speichern'), ('butSave', 3, 'Save'), ('butClear', 0, 'Zurücksetzen'), ('butClear', 3, 'Reset'),
    ('dgdHeader1', 0, 'Anzeige'), ('dgdHeader1', 3, 'Display'), ('dgdHeader2', 0, 'Pflichtfeld'), ('dgdHeader2', 3, 'Mandatory'),
    ('OverwriteLabel', 0, 'Überschreiben'), ('OverwriteLabel', 3, 'Overwrite'),
    ('NotLabel', 0, 'Nie'), ('NotLabel', 3, 'Never'), ('EmptyLabel', 0, 'Nur leere Werte'), ('EmptyLabel', 3, 'Empty values only'),
    ('AlwaysLabel', 0, 'Immer'), ('AlwaysLabel', 3, 'Always'),
    ('messageError', 0, 'Der Eintrag konnte nicht gelöscht werden. Bitte zuerst einen Eintrag wählen.'),
    ('messageError', 3, 'The entry could not be deleted. Please choose an entry first.'),
    ('ExpensesLabel1', 0, 'Reisekosten'), ('ExpensesLabel1', 3, 'Travel costs'),
    ('ExpensesLabel2', 0, 'Verpflegung'), ('ExpensesLabel2', 3, 'Meals'),
    ('ExpensesLabel3', 0, 'Übernachtung'), ('ExpensesLabel3', 3, 'Accommodation'),
    ('Preview', 0, 'Vorschau'), ('Preview', 3, 'Preview'),
    ('DateOfEntry', 0, 'Eintragsdatum'), ('DateOfEntry', 3, 'Date of entry'),
    ('categorie', 0, 'Kategorien'), ('categorie', 3, 'Categories');
-- end 036

-- 025 Renmenex.Shop: the shop's settings (order numbers from 1000, CHF, shipping and low-quantity surcharges; no
-- card-payment account), the CU settings the shop reads (status changes allowed, orders shown on a contact, new shop
-- contacts subscribed to the newsletter topic 1 of 036), tax codes (8.1 % normal, 2.6 % reduced), quantity units,
-- a manufacturer, the payment types (1 in advance, 2 on invoice, 3 credit card) and card companies, the order
-- statuses (German 0, English 3), two categories under the top level and three active products in them.
INSERT INTO SHOP_SETTINGS (shop_setting_key, shop_setting_value) VALUES
    ('orderNr_startingNumber', '1000'), ('OrderNr_Format', '000000'), ('postfinance_currency', 'CHF'),
    ('postfinance_language', 'de_DE'), ('postfinance_sha_method', 'SHA1'),
    ('Shop_ShippingCostsDomesticExcl', '9.00'), ('Shop_ShippingCostsDomesticVatRate', '8.1'),
    ('Shop_ShippingCostsInternationalExcl', '25.00'), ('Shop_ShippingCostsInternationalVatRate', '0'),
    ('Shop_ShippingCostsDomesticCountryID', '41'), ('Shop_LowQuantitySurchargeExcl', '5.00'),
    ('Shop_LowQuantitySurchargeVatRate', '8.1'), ('Shop_LowQuantitySurchargeThresholdExcl', '50.00'),
    ('Shop_PDF_LowQuantitySavedWithoutTax', '0'), ('Shop_PDF_ShippingCostsSavedWithoutTax', '0');
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES
    ('SHOP_AllowEditOrderStatus', 'true'), ('SHOP_ContactShopOrders', '1'),
    ('SHOP_NumberOfOrdersToDisplayOnContactShopOrders', '18'), ('SHOP_NewsletterCategory', '1'),
    ('SHOP_OriginCategory', '0');
INSERT INTO SHOP_TAXCODE (taxcode_id, taxRate, status, taxType) VALUES (1, 8.1, 1, 1), (2, 2.6, 1, 2);
INSERT INTO SHOP_QUANTITYUNIT (quantityunit_id, fk_language_id, quantityunit, status) VALUES
    (1, 0, 'Stück', 1), (1, 3, 'piece', 1), (2, 0, 'Packung', 1), (2, 3, 'pack', 1);
INSERT INTO SHOP_MANUFACTURER (manufacturer_id, manufacturer, status) VALUES (1, 'Muster AG', 1);
INSERT INTO SHOP_PAYMENT (payment_id, fk_language_id, paymentMethod, status, show_ccard) VALUES
    (1, 0, 'Vorauskasse', 1, 0), (1, 3, 'Payment in advance', 1, 0), (2, 0, 'Rechnung', 1, 0),
    (2, 3, 'Invoice', 1, 0), (3, 0, 'Kreditkarte', 1, 1), (3, 3, 'Credit card', 1, 1);
INSERT INTO SHOP_CCARD_COMPANY (ccard_company_id, ccard_company, status) VALUES (1, 'MasterCard', 1), (2, 'Visa', 1);
INSERT INTO SHOP_ORDERSTATUS (id, language_id, name, active) VALUES
    (0, 0, 'Neu', 1), (0, 3, 'New', 1), (1, 0, 'Versandt', 1), (1, 3, 'Shipped', 1),
    (2, 0, 'Zahlung ausstehend', 1), (2, 3, 'Payment pending', 1), (3, 0, 'Bezahlt', 1), (3, 3, 'Paid', 1);
INSERT INTO SHOP_CATEGORY (category_id, language_id, name, text) VALUES
    (2, 0, 'Bücher', 'Fachbücher'), (2, 3, 'Books', 'Reference books'),
    (3, 0, 'Kurse', 'Kurse und Seminare'), (3, 3, 'Courses', 'Courses and seminars');
INSERT INTO SHOP_CATEGORYRELATION (category_id, childcategory_id, level, status, position) VALUES (0, 2, 1, 1, 1), (0, 3, 1, 1, 2);
INSERT INTO SHOP_PRODUCT (product_id, productNr, price, status, taxcode_id, quantityUnit, manufacturer, position,
    activeDate, expireDate) VALUES
    (1, 'B-100', 49.00, 3, 2, 1, 1, 1, '2020-01-01 00:00:00', '2099-12-31 00:00:00'),
    (2, 'B-200', 29.50, 3, 2, 1, 1, 2, '2020-01-01 00:00:00', '2099-12-31 00:00:00'),
    (3, 'K-100', 480.00, 3, 1, 2, 1, 3, '2020-01-01 00:00:00', '2099-12-31 00:00:00');
INSERT INTO SHOP_PRODUCTDESCRIPTION (product_id, language_id, description1, description2, text1) VALUES
    (1, 0, 'Handbuch Redaktion', 'Gebunden, 320 Seiten', 'Das Handbuch für Redaktionen.'),
    (1, 3, 'Editorial handbook', 'Hardcover, 320 pages', 'The handbook for editors.'),
    (2, 0, 'Newsletter-Praxis', 'Broschiert, 120 Seiten', 'Newsletter planen und versenden.'),
    (2, 3, 'Newsletter practice', 'Paperback, 120 pages', 'Planning and sending newsletters.'),
    (3, 0, 'Redaktionskurs', 'Zwei Tage', 'Kurs für neue Redaktorinnen und Redaktoren.'),
    (3, 3, 'Editorial course', 'Two days', 'Course for new editors.');
INSERT INTO SHOP_PRODUCT_CATEGORY (product_id, category_id) VALUES (1, 2), (2, 2), (3, 3);
INSERT INTO SHOP_QUANTITYPRICING (product_id, quantity, price, type) VALUES (2, 10, 25.00, 1);
-- end 025

-- 047 Renmenex.SessionState: a front-end (extranet) contact to try the login with: username "extranet",
-- e-mail extranet@example.com, password "Extranet2024", subscribed to "Produkte" (category topic 1) and "Seminare" (3),
-- with the rights read (1) and download (2) for the extended mode; the login form 47 locks a contact out after
-- three failed logins in a row.
INSERT INTO NL_CONTACT (fk_salutation_id, firstname, surname, email, fk_language_id, username, password, code,
    company, city, postalcode, countrycode, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) VALUES
    (1, 'Erich', 'Extra', 'extranet@example.com', 0, 'extranet', 'Extranet2024', 'e4x7t2r9n1', 'Muster AG', 'Bern', '3000', '1', 3, 1, 1);
INSERT INTO NL_FORM (form_id, formName, optIn, status, publicForm, MaxNumberUnsuccessfullyLogin, BlockingUnsuccessfullyLoginMessage) VALUES
    (47, 'Extranet-Login', 1, 1, 0, 3, 'Ihr Zugang ist nach zu vielen Fehlversuchen gesperrt.');
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id)
    SELECT contact_id, 1, 1, 47 FROM NL_CONTACT WHERE username = 'extranet'
    UNION ALL SELECT contact_id, 3, 1, 47 FROM NL_CONTACT WHERE username = 'extranet';
INSERT INTO NL_RIGHTS (rights_id, rights, status) VALUES (1, 'Download', 1), (2, 'Upload', 1);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_RIGHTS (fk_contact_id, fk_categories_topics_id, fk_rights_id)
    SELECT contact_id, 1, 1 FROM NL_CONTACT WHERE username = 'extranet'
    UNION ALL SELECT contact_id, 1, 2 FROM NL_CONTACT WHERE username = 'extranet'
    UNION ALL SELECT contact_id, 3, 1 FROM NL_CONTACT WHERE username = 'extranet';
-- end 047
-- 006 Renmenex.ContentUpdate.CUBusinessLogic (document management): the document rights by the ids of
-- Right.RightEnum (1 download, 2 upload, 3 modify, 4 delete; kept where a part above has made the id already),
-- the file object's properties that the upload and the document manager read (FileUpload: template path, store,
-- size, type, date, author, legend, PDF browser; DocumentManager_FieldToDisplay: the field lists, and the Rows
-- of a container's field), and the captions of the file properties the document manager shows.
INSERT OR IGNORE INTO NL_RIGHTS (rights_id, rights, status) VALUES (1, 'Download', 1), (2, 'Upload', 1), (3, 'Modify', 1), (4, 'Delete', 1);
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (336, 'FileStore'), (29, 'Size'), (31, 'Filetype'), (61, 'Date'), (69, 'Author'), (44, 'Legend'), (399, 'UsePDFBrowser'),
    (402, 'PDFAllowDownload'), (403, 'PDFAllowPrint'), (395, 'FieldsToDisplayOnDocumentManagerTable'), (396, 'FieldsToEditInDocumentManager'),
    (674, 'FieldToDisplayOnInformation'), (2, 'Rows');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 9, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Path', 'TemplatePath', 'FileStore',
        'Size', 'Filetype', 'Date', 'Author', 'Legend', 'UsePDFBrowser', 'PDFAllowDownload', 'PDFAllowPrint', 'FieldsToDisplayOnDocumentManagerTable',
        'FieldsToEditInDocumentManager', 'FieldToDisplayOnInformation')
    UNION ALL SELECT 5, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'Rows';
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('FileManager_FileProperty_Size', 0, 'Grösse (KB)'), ('FileManager_FileProperty_Size', 3, 'Size (KB)'),
    ('FileManager_FileProperty_Filetype', 0, 'Dateityp'), ('FileManager_FileProperty_Filetype', 3, 'File type'),
    ('FileManager_FileProperty_Caption', 0, 'Titel'), ('FileManager_FileProperty_Caption', 3, 'Title'),
    ('FileManager_FileProperty_Filename', 0, 'Dateiname'), ('FileManager_FileProperty_Filename', 3, 'File name'),
    ('FileManager_FileProperty_Date', 0, 'Datum'), ('FileManager_FileProperty_Date', 3, 'Date'),
    ('FileManager_FileProperty_Author', 0, 'Autor'), ('FileManager_FileProperty_Author', 3, 'Author'),
    ('FileManager_FileProperty_Legend', 0, 'Legende'), ('FileManager_FileProperty_Legend', 3, 'Legend'),
    ('UploadFileFailedMessage', 0, 'Die Datei konnte nicht hochgeladen werden'), ('UploadFileFailedMessage', 3, 'The file could not be uploaded');
-- end 006

-- 044 Renmenex.ContentUpdate (public-site controls): the start page "index" (3) of the web shows through its
-- template templates/start.aspx (property Template; the public links add the leading slash, the back end maps it from
-- tool/, where start.sh links the public site's templates, and the XML export joins it to webpath): container "content" with a field, an image, a link and
-- a list "news" of two entries; placeholder container "main" (ContainerType 1) with the part "teaser" (template
-- /templates/teaser.ascx: a field and a file, which CUFile resolves at Init, when only a part already holds its
-- container); a second page "about" for the navigation; the newsletter landing page "landing".
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (14, 'Template');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (3, 14, 1, 1), (4, 14, 1, 1), (12, 1, 0, 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (4401, 'content', 4, 'Inhalt'), (4402, 'title', 5, 'Titel'), (4403, 'logo', 6, 'Logo'),
    (4404, 'partner', 12, 'Partner'), (4405, 'brochure', 9, 'Broschüre'), (4406, 'news', 7, 'News'),
    (4407, 'entry1', 4, 'Eintrag 1'), (4408, 'entry2', 4, 'Eintrag 2'), (4409, 'headline', 5, 'Schlagzeile'),
    (4410, 'headline', 5, 'Schlagzeile'), (4411, 'main', 4, 'Hauptbereich'), (4412, 'teaser', 4, 'Teaser'),
    (4413, 'text', 5, 'Text'), (4414, 'about', 3, 'Über uns'), (4415, 'landing', 3, 'Aktion');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (3, 14, 0, 'templates/start.aspx'), (4414, 14, 0, 'templates/start.aspx'),
    (4415, 14, 0, 'templates/landing.aspx'),
    (4414, 0, 0, 'Über uns'), (4414, 0, 3, 'About us'), (4415, 0, 0, 'Aktion'), (4415, 0, 3, 'Campaign'),
    (4403, 20, 0, 'logo.png'), (4405, 20, 0, 'broschuere.pdf'),
    (4404, 1, 0, 'http://www.example.com/partner'), (4404, 1, 3, 'http://www.example.com/partner'),
    (4404, 0, 0, 'Unser Partner'), (4404, 0, 3, 'Our partner'),
    (4411, 46, 0, '1'), (4412, 14, 0, '/templates/teaser.ascx');
-- A field's text (property Value) lives in LONGTEXT, its value row holding the marker 'LongText'.
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4401, 4402, 1, 0, 'LongText'), (4402, 4402, 1, 3, 'LongText'), (4403, 4409, 1, 0, 'LongText'),
    (4404, 4409, 1, 3, 'LongText'), (4405, 4410, 1, 0, 'LongText'), (4406, 4410, 1, 3, 'LongText'),
    (4407, 4413, 1, 0, 'LongText'), (4408, 4413, 1, 3, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (4401, 'Willkommen bei Renmenex'), (4402, 'Welcome to Renmenex'), (4403, 'Neue Produkte im Herbst'),
    (4404, 'New products this autumn'), (4405, 'Messe in Bern'), (4406, 'Fair in Bern'),
    (4407, 'Teaser des Hauptbereichs'), (4408, 'Teaser of the main area');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (3, 4401, 1, 3, 1), (4401, 4402, 1, 3, 1), (4401, 4403, 1, 3, 2), (4401, 4404, 1, 3, 3), (4412, 4405, 1, 3, 2),
    (4401, 4406, 1, 3, 5), (4406, 4407, 1, 3, 1), (4406, 4408, 1, 3, 2), (4407, 4409, 1, 3, 1), (4408, 4410, 1, 3, 1),
    (3, 4411, 1, 3, 2), (4411, 4412, 1, 3, 1), (4412, 4413, 1, 3, 1),
    (2, 4414, 1, 3, 2), (2, 4415, 1, 3, 3), (4415, 4401, 1, 3, 1);
-- The page's objects stand in German (0) and English (3), as ObjAdmin.InsertLanguage gives a page's objects in the
-- back end (the page editor shows a part only in a language it stands in).
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id)
    SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE o.obj_id BETWEEN 4401 AND 4415;
-- Pages of the web whose templates host controls no other page does: "extranet" 009's secure-pages login
-- (LoginForm.ascx), "loginbox" 009's small login box (Login_Net.ascx, with its own form), "library" 044's page and part
-- libraries for arranging (?arrange=true) beside the placeholder "main".
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (4490, 'extranet', 3, 'Extranet'), (4491, 'loginbox', 3, 'Login'), (4492, 'library', 3, 'Bibliothek');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4490, 14, 0, 'templates/extranet.aspx'), (4491, 14, 0, 'templates/loginbox.aspx'),
    (4492, 14, 0, 'templates/library.aspx'), (4490, 0, 0, 'Extranet'), (4491, 0, 0, 'Login'), (4492, 0, 0, 'Bibliothek');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 4490, 1, 3, 90), (2, 4491, 1, 3, 91), (2, 4492, 1, 3, 92), (4492, 4411, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (4490, 0), (4490, 3), (4491, 0), (4491, 3), (4492, 0), (4492, 3);
-- The part library (CU settings ContainerLibraryId: AddPart.aspx copies its parts into a page's placeholder, and
-- CUPartLibraryId: 044's libraries on library.aspx offer them): the rubric "Teile" (4493) with the part "teaser" (4494,
-- template /templates/teaser.ascx, a field "text").
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (4493, 'Teile', 2, 'Teile'), (4494, 'teaser', 4, 'Teaser'), (4495, 'text', 5, 'Text');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (1, 4493, 1, 3, 3), (4493, 4494, 1, 3, 1), (4494, 4495, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id)
    SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE o.obj_id BETWEEN 4493 AND 4495;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4493, 0, 0, 'Teile'), (4493, 0, 3, 'Parts'), (4494, 0, 0, 'Teaser'), (4494, 0, 3, 'Teaser'), (4494, 14, 0, '/templates/teaser.ascx');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4493, 4495, 1, 0, 'LongText'), (4494, 4495, 1, 3, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (4493, 'Neuer Teaser'), (4494, 'New teaser');
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 4493, 2), (1, 4494, 2), (1, 4495, 2);
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('ContainerLibraryId', '4493'), ('CUPartLibraryId', '4493');
-- The library's form part "formular" (4496, class 54, template /templates/form.ascx: 044's CUForm over it, posting to its
-- action, by default 013's mailer) with its container "fields" (4497), whose fields (questions, class 44) the page editor
-- adds: the form's mail settings and button text (the editor's Sender, Recipient, Subject, ButtonLabelling), its
-- check messages (005 Form.ErrorMessage's ScriptMessage: Header, and general for every field), a field's checks
-- (Validate), a captcha's error page (its answer's Rows) and a drop-down answer's recipient (TextAnswer).
INSERT INTO OBJ_PROP_FIELD (propertyname) VALUES ('Recipient'), ('ButtonLabelling'), ('ScriptMessage'), ('Validate'), ('TextAnswer');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 54, obj_prop_field_id, CASE WHEN propertyname IN ('Subject', 'ButtonLabelling', 'ScriptMessage') THEN 0 ELSE 1 END, 1
    FROM OBJ_PROP_FIELD WHERE propertyname IN ('Template', 'Sender', 'Recipient', 'Subject', 'ButtonLabelling', 'ScriptMessage')
    UNION ALL SELECT 44, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'Validate'
    UNION ALL SELECT 45, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Rows', 'TextAnswer');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (4496, 'formular', 54, 'Formular'), (4497, 'fields', 4, 'Felder');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (4493, 4496, 1, 3, 2), (4496, 4497, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (4496, 0), (4496, 3), (4497, 0), (4497, 3);
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 4496, 2), (1, 4497, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4496, 0, 0, 'Formular'), (4496, 0, 3, 'Form'), (4497, 0, 0, 'Felder'), (4497, 0, 3, 'Fields'), (4496, 14, 0, '/templates/form.ascx');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 4496, f.obj_prop_field_id, v.l, v.t FROM OBJ_PROP_FIELD f INNER JOIN (
        SELECT 'ButtonLabelling' AS p, 0 AS l, 'Senden' AS t UNION ALL SELECT 'ButtonLabelling', 3, 'Send'
        UNION ALL SELECT 'ScriptMessage', 0, 'Header#Bitte prüfen Sie Ihre Angaben.;general#Bitte füllen Sie dieses Feld richtig aus.'
        UNION ALL SELECT 'ScriptMessage', 3, 'Header#Please check your entries.;general#Please fill in this field correctly.') v ON v.p = f.propertyname;
-- the logo's enlarged picture (CUImage with Popup: its AlternativeSrc, the image's L-filename), the picture itself
INSERT INTO OBJ_PROP_FIELD (propertyname) VALUES ('L-filename');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 6, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'L-filename';
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 4403, obj_prop_field_id, 0, 'logo.png' FROM OBJ_PROP_FIELD WHERE propertyname = 'L-filename';
-- 044's forms: a drop-down question's list (CUFormField): ObjectSet, a list's id or the name of the list in each item of
-- the list that names it in TargetDropDown, the question that follows the item chosen.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (345, 'ObjectSet'), (346, 'TargetDropDown');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (44, 345, 1, 1), (44, 346, 1, 1);
-- end 044
-- 013 Renmenex.ContentUpdate.UI: the property "locked" of pages, which the workflow tasks Lock and Unlock set and
-- clear and the locked-pages screen (LockedObjects.aspx) lists (one value for all languages).
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (41, 'locked');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 3, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'locked';
-- 013 pages: the web (2) and its start page (3) stand in German (0) and English (3), as the page editor
-- (page.aspx) checks before it opens a page in a language.
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (2, 0), (2, 3), (3, 0), (3, 3);
-- The start page's parts may be managed (property PartManageable: the editor's "add part" opens AddPart.aspx).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (364, 'PartManageable');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 3, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'PartManageable';
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 3, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname = 'PartManageable';
-- A part (container, class 4) may have its own languages in the page editor's part properties (container property
-- EnablePartProperty, set in properties.aspx; CU setting EnablePartProperty).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (367, 'EnablePartProperty');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (4, 367, 1, 1);
-- The start page may be deleted (property Deletable), which offers its page properties in the editor.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (53, 'Deletable');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 3, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'Deletable';
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 3, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname = 'Deletable';
-- Which classes an object of a class may hold (005's Obj.Classes through ListClasses, UtilObjClass): the web
-- holds rubrics and pages, a rubric rubrics and pages, a page subpages (NewObject.aspx offers them).
INSERT OR IGNORE INTO CLASS_RELATION (parent_class_id, child_class_id) VALUES (0, 1), (1, 2), (1, 3), (2, 2), (2, 3), (3, 3);
-- 013 file and image dialogs: the image dialog is on (else ImageDialog.aspx sends to image.aspx, which is absent),
-- the image class has the file properties the dialog reads and writes; the labels of a file's download link and of a
-- missing file (fileupload.aspx, ImageDetail.aspx).
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('ImageDialog', '1');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 6, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Path', 'TemplatePath', 'Size', 'Filetype', 'Legend');
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('DownloadLabel', 0, 'Herunterladen'), ('DownloadLabel', 3, 'Download'),
    ('FileNotFoundLabel', 0, 'Datei nicht gefunden'), ('FileNotFoundLabel', 3, 'File not found');
-- 013 labels: the UILabelling texts (German 0, English 3) that the page editor (page.aspx), NewObject.aspx and the
-- object properties (properties.aspx, with its object header ObjectInfo.ascx) ask getString for; a key another part
-- seeds first stays as it is.
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('ActiveLabel', 0, 'Aktiv'), ('ActiveLabel', 3, 'Active'),
    ('NotActiveLabel', 0, 'Nicht aktiv'), ('NotActiveLabel', 3, 'Not active'),
    ('AddColumnLabel', 0, 'Spalte hinzufügen'), ('AddColumnLabel', 3, 'Add column'),
    ('AddObjectButton', 0, 'Objekt hinzufügen'), ('AddObjectButton', 3, 'Add object'),
    ('AddPageLabel', 0, 'Unterseite hinzufügen'), ('AddPageLabel', 3, 'Add subpage'),
    ('AddPart', 0, 'Teil hinzufügen'), ('AddPart', 3, 'Add part'),
    ('AddToLibraryButton', 0, 'In Bibliothek'), ('AddToLibraryButton', 3, 'Add to library'),
    ('AlternativeImageNoScaleLabel', 0, 'Alternativbild, nicht skalieren'), ('AlternativeImageNoScaleLabel', 3, 'Alternative image, no scaling'),
    ('BackLabel', 0, 'Zurück'), ('BackLabel', 3, 'Back'),
    ('BrowseButton', 0, 'Durchsuchen'), ('BrowseButton', 3, 'Browse'),
    ('ByLabel', 0, 'von'), ('ByLabel', 3, 'by'),
    ('CaptionLabel', 0, 'Titel'), ('CaptionLabel', 3, 'Caption'),
    ('CategoriesButton', 0, 'Kategorien'), ('CategoriesButton', 3, 'Categories'),
    ('CategoriesLabel', 0, 'Kategorien'), ('CategoriesLabel', 3, 'Categories'),
    ('ChildObjectLabel', 0, 'Als Unterobjekt'), ('ChildObjectLabel', 3, 'As child object'),
    ('ParentObjectLabel', 0, 'Als übergeordnetes Objekt'), ('ParentObjectLabel', 3, 'As parent object'),
    ('Close2Button', 0, 'Schliessen'), ('Close2Button', 3, 'Close'),
    ('CodeGeneratorButton', 0, 'Code-Generator'), ('CodeGeneratorButton', 3, 'Code generator'),
    ('ColumnNameLabel', 0, 'Spaltenname'), ('ColumnNameLabel', 3, 'Column name'),
    ('ConditionLabel', 0, 'Bedingung'), ('ConditionLabel', 3, 'Condition'),
    ('ConfirmDeletePageMessage', 0, 'Wollen Sie diese Seite wirklich löschen?'), ('ConfirmDeletePageMessage', 3, 'Do you really want to delete this page?'),
    ('ContactIDLabel', 0, 'Kontakt-ID'), ('ContactIDLabel', 3, 'Contact ID'),
    ('ContentAuthor', 0, 'Autor'), ('ContentAuthor', 3, 'Author'),
    ('ContentDateAppointmentFrom', 0, 'Termin von'), ('ContentDateAppointmentFrom', 3, 'Appointment from'),
    ('ContentDateAppointmentTo', 0, 'Termin bis'), ('ContentDateAppointmentTo', 3, 'Appointment to'),
    ('ContentDateContent', 0, 'Datum des Inhalts'), ('ContentDateContent', 3, 'Content date'),
    ('ContentDossier', 0, 'Dossier'), ('ContentDossier', 3, 'Dossier'),
    ('ContentIntroduction', 0, 'Einleitung'), ('ContentIntroduction', 3, 'Introduction'),
    ('ContentLink', 0, 'Link'), ('ContentLink', 3, 'Link'),
    ('ContentMeetingPlace', 0, 'Treffpunkt'), ('ContentMeetingPlace', 3, 'Meeting place'),
    ('ContentOrigin', 0, 'Herkunft'), ('ContentOrigin', 3, 'Origin'),
    ('ContentProject', 0, 'Projekt'), ('ContentProject', 3, 'Project'),
    ('ContentTag', 0, 'Schlagwort'), ('ContentTag', 3, 'Tag'),
    ('ContentTheme', 0, 'Thema'), ('ContentTheme', 3, 'Theme'),
    ('ContentTitle', 0, 'Titel'), ('ContentTitle', 3, 'Title'),
    ('ContentType', 0, 'Typ'), ('ContentType', 3, 'Type'),
    ('CopyLabel', 0, 'Kopieren'), ('CopyLabel', 3, 'Copy'),
    ('CopyNewsletterLabel', 0, 'Newsletter kopieren'), ('CopyNewsletterLabel', 3, 'Copy newsletter'),
    ('CopyObjectButton', 0, 'Objekt kopieren'), ('CopyObjectButton', 3, 'Copy object'),
    ('CreateNewObjectLabel', 0, 'Neues Objekt erstellen'), ('CreateNewObjectLabel', 3, 'Create new object'),
    ('CriteriaLabel', 0, 'Mit Kriterien anzeigen'), ('CriteriaLabel', 3, 'Show with criteria'),
    ('DeleteAgendaItemVotes', 0, 'Stimmen des Traktandums löschen'), ('DeleteAgendaItemVotes', 3, 'Delete the votes of the agenda item'),
    ('DeleteVotingPageVotes', 0, 'Stimmen der Abstimmung löschen'), ('DeleteVotingPageVotes', 3, 'Delete the votes of the voting'),
    ('DeleteVotesTextLabel', 0, 'Wollen Sie die Stimmen wirklich löschen?'), ('DeleteVotesTextLabel', 3, 'Do you really want to delete the votes?'),
    ('DeleteNewsletterConfirmLabel', 0, 'Wollen Sie diesen Newsletter wirklich löschen?'), ('DeleteNewsletterConfirmLabel', 3, 'Do you really want to delete this newsletter?'),
    ('DeleteNewsletterMessageFailedLabel', 0, 'Der Newsletter konnte nicht gelöscht werden.'), ('DeleteNewsletterMessageFailedLabel', 3, 'The newsletter could not be deleted.'),
    ('DeleteObjectButton', 0, 'Objekt löschen'), ('DeleteObjectButton', 3, 'Delete object'),
    ('DeleteObjectMessage', 0, 'Wollen Sie das Objekt {0} "{1}" mit {2} Unterobjekten wirklich löschen?'), ('DeleteObjectMessage', 3, 'Do you really want to delete object {0} "{1}" with {2} child objects?'),
    ('DeletePageButton', 0, 'Seite löschen'), ('DeletePageButton', 3, 'Delete page'),
    ('DirectoryNameLabel', 0, 'Verzeichnisname'), ('DirectoryNameLabel', 3, 'Directory name'),
    ('EditButton', 0, 'Bearbeiten'), ('EditButton', 3, 'Edit'),
    ('ExportLabel', 0, 'Export'), ('ExportLabel', 3, 'Export'),
    ('ImportLabel', 0, 'Import'), ('ImportLabel', 3, 'Import'),
    ('ImportExportLabel', 0, 'Import und Export'), ('ImportExportLabel', 3, 'Import and export'),
    ('NoImportExportButton', 0, 'Kein Import/Export'), ('NoImportExportButton', 3, 'No import/export'),
    ('FalseLabel', 0, 'Nein'), ('FalseLabel', 3, 'False'),
    ('TrueLabel', 0, 'Ja'), ('TrueLabel', 3, 'True'),
    ('TrueAddLabel', 0, 'Ja, hinzufügen'), ('TrueAddLabel', 3, 'True, add'),
    ('FieldTypeLabel2', 0, 'Feldtyp'), ('FieldTypeLabel2', 3, 'Field type'),
    ('FilenameLabel', 0, 'Dateiname'), ('FilenameLabel', 3, 'File name'),
    ('GroupNameLabel', 0, 'Gruppenname'), ('GroupNameLabel', 3, 'Group name'),
    ('KeepFilenameLabel', 0, 'Dateinamen behalten'), ('KeepFilenameLabel', 3, 'Keep file name'),
    ('ScaleImageLabel', 0, 'Bild skalieren'), ('ScaleImageLabel', 3, 'Scale image'),
    ('ScaleImageNoLabel', 0, 'Bild nicht skalieren'), ('ScaleImageNoLabel', 3, 'Do not scale image'),
    ('LibraryObjectButton', 0, 'Aus Bibliothek'), ('LibraryObjectButton', 3, 'From library'),
    ('LockedStatusLabel', 0, 'Gesperrt'), ('LockedStatusLabel', 3, 'Locked'),
    ('NameLabel', 0, 'Name'), ('NameLabel', 3, 'Name'),
    ('NewEntriesFirstLabel', 0, 'Neue Einträge zuerst'), ('NewEntriesFirstLabel', 3, 'New entries first'),
    ('NewEntriesLastLabel', 0, 'Neue Einträge zuletzt'), ('NewEntriesLastLabel', 3, 'New entries last'),
    ('NewObjectInfoLabel', 0, 'Das neue Objekt wird unter dem aktuellen Objekt angelegt.'), ('NewObjectInfoLabel', 3, 'The new object is created below the current object.'),
    ('NewRelationLabel', 0, 'Neue Beziehung'), ('NewRelationLabel', 3, 'New relation'),
    ('ObjectCreationMessage', 0, 'Bitte geben Sie einen Namen ein.'), ('ObjectCreationMessage', 3, 'Please enter a name.'),
    ('ObjectIDLabel', 0, 'Objekt-ID'), ('ObjectIDLabel', 3, 'Object ID'),
    ('ObjectNameLabel', 0, 'Objektname'), ('ObjectNameLabel', 3, 'Object name'),
    ('ObjectTypeLabel', 0, 'Objekttyp'), ('ObjectTypeLabel', 3, 'Object type'),
    ('ObjectsetColumnEditorLabel', 0, 'Spalten der Liste bearbeiten'), ('ObjectsetColumnEditorLabel', 3, 'Edit the list columns'),
    ('NewsletterPreviewWithConditionLabel', 0, 'Vorschau mit Bedingung'), ('NewsletterPreviewWithConditionLabel', 3, 'Preview with condition'),
    ('NewsletterPropertiesLabel', 0, 'Newsletter-Eigenschaften'), ('NewsletterPropertiesLabel', 3, 'Newsletter properties'),
    ('NewsletterPropertyButton', 0, 'Newsletter-Eigenschaften'), ('NewsletterPropertyButton', 3, 'Newsletter properties'),
    ('NewsletterTitleLabel', 0, 'Newsletter-Titel'), ('NewsletterTitleLabel', 3, 'Newsletter title'),
    ('YesLabel', 0, 'Ja'), ('YesLabel', 3, 'Yes'),
    ('NoLabel', 0, 'Nein'), ('NoLabel', 3, 'No'),
    ('NotificationButton', 0, 'Benachrichtigung'), ('NotificationButton', 3, 'Notification'),
    ('OKButton', 0, 'OK'), ('OKButton', 3, 'OK'),
    ('OutputLanguageLabel', 0, 'Ausgabesprache'), ('OutputLanguageLabel', 3, 'Output language'),
    ('OutputLanguageMessage', 0, 'Die Seite steht in dieser Sprache noch nicht zur Verfügung.'), ('OutputLanguageMessage', 3, 'The page is not yet available in this language.'),
    ('PagePropertiesLabel', 0, 'Seiteneigenschaften'), ('PagePropertiesLabel', 3, 'Page properties'),
    ('PagePropertyButton', 0, 'Seiteneigenschaften'), ('PagePropertyButton', 3, 'Page properties'),
    ('PageTitleLabel', 0, 'Seitentitel'), ('PageTitleLabel', 3, 'Page title'),
    ('PartHistoryLabel', 0, 'Verlauf'), ('PartHistoryLabel', 3, 'History'),
    ('PartPropertyLabel', 0, 'Eigenschaften des Teils'), ('PartPropertyLabel', 3, 'Part properties'),
    ('PositionLabel', 0, 'Position'), ('PositionLabel', 3, 'Position'),
    ('PreviewButton', 0, 'Vorschau'), ('PreviewButton', 3, 'Preview'),
    ('PreviewLoadingText', 0, 'Die Vorschau wird geladen ...'), ('PreviewLoadingText', 3, 'Loading the preview ...'),
    ('PropertiesLabel', 0, 'Eigenschaften'), ('PropertiesLabel', 3, 'Properties'),
    ('PublishButton', 0, 'Publizieren'), ('PublishButton', 3, 'Publish'),
    ('RelationLabel', 0, 'Beziehungen'), ('RelationLabel', 3, 'Relations'),
    ('SecurityLabel', 0, 'Sicherheit'), ('SecurityLabel', 3, 'Security'),
    ('SelectionBasisLabel', 0, 'Selektionsbasis'), ('SelectionBasisLabel', 3, 'Selection basis'),
    ('WorkflowLabel', 0, 'Workflow'), ('WorkflowLabel', 3, 'Workflow'),
    ('SearchDirectoryButton', 0, 'Verzeichnis durchsuchen'), ('SearchDirectoryButton', 3, 'Search directory'),
    ('ShowAllContentLabel', 0, 'Allen Inhalt anzeigen'), ('ShowAllContentLabel', 3, 'Show all content'),
    ('ShowNoContentLabel', 0, 'Keinen Inhalt anzeigen'), ('ShowNoContentLabel', 3, 'Show no content'),
    ('ShowButton', 0, 'Anzeigen'), ('ShowButton', 3, 'Show'),
    ('ShowPartHistoryTitle', 0, 'Verlauf von {0}'), ('ShowPartHistoryTitle', 3, 'History of {0}'),
    ('StatisticsButton', 0, 'Statistik'), ('StatisticsButton', 3, 'Statistics'),
    ('SurveyOptionsButton', 0, 'Umfrage-Optionen'), ('SurveyOptionsButton', 3, 'Survey options'),
    ('SurveyStatisticButton', 0, 'Umfrage-Statistik'), ('SurveyStatisticButton', 3, 'Survey statistics'),
    ('TextPreviewButton', 0, 'Textvorschau'), ('TextPreviewButton', 3, 'Text preview'),
    ('TextfieldLabel', 0, 'Textfeld'), ('TextfieldLabel', 3, 'Text field'),
    ('TimestampLabel', 0, 'Zeitpunkt'), ('TimestampLabel', 3, 'Timestamp'),
    ('UrlRewriteExisted_Message', 0, 'Diese URL wird bereits verwendet.'), ('UrlRewriteExisted_Message', 3, 'This URL is already in use.'),
    ('VisibleInNavigationLabel', 0, 'In der Navigation sichtbar'), ('VisibleInNavigationLabel', 3, 'Visible in navigation'),
    ('WysiwygParselabel', 0, 'WYSIWYG-Inhalt umwandeln'), ('WysiwygParselabel', 3, 'Parse WYSIWYG content'),
    ('Status0', 0, 'Neu'), ('Status0', 3, 'New'),
    ('Status1', 0, 'Geändert'), ('Status1', 3, 'Changed'),
    ('Status2', 0, 'In Bearbeitung'), ('Status2', 3, 'In progress'),
    ('Status3', 0, 'Publiziert'), ('Status3', 3, 'Published'),
    ('PageStatus0', 0, 'Aktiv'), ('PageStatus0', 3, 'Active'),
    ('PageStatus1', 0, 'Inaktiv'), ('PageStatus1', 3, 'Inactive');
-- 013 secure downloads (SecureFileAccess.ashx): one service whose files the public site serves under /files/, and the
-- mail that sends a requested download link ([download-link] in its body).
INSERT INTO SERV_ServiceDefinition (ServiceDefinitionId, Name, FileRoot, Active) VALUES (1, 'Downloads', '/files/', 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (13101, 'downloadlink_mail', 4, 'Mail Download-Link'), (13102, 'sender', 5, 'Absender'), (13103, 'subject', 5, 'Betreff'),
    (13104, 'body', 5, 'Text');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 13101, 1, 3, 10), (13101, 13102, 1, 3, 1), (13101, 13103, 1, 3, 2), (13101, 13104, 1, 3, 3);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (13101, 13102, 1, 0, 'LongText'), (13102, 13103, 1, 0, 'LongText'), (13103, 13104, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (13101, 'noreply@example.com'), (13102, 'Ihr Download'), (13103, 'Ihr Download-Link: [download-link]');
-- 013 image categories and the FTP import (FileCategoriesForm.aspx): the images of a web lie in the folder ImageFolder of
-- its template path; FTP uploads land in FileFtpPath (start.sh sets this machine's folder), a folder per user, which
-- the FTP server at FileFtpUrl serves.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('ImageFolder', 'images'), ('FileFtpPath', '@RUN@/ftp/');
-- 013 object tabs (relations, security, languages, workflow) and workflow control: their labels.
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('AddButton', 0, 'Hinzufügen'), ('AddButton', 3, 'Add'),
    ('AddGroupsButton', 0, 'Gruppen hinzufügen'), ('AddGroupsButton', 3, 'Add groups'),
    ('AssignedGroupsLabel', 0, 'Zugewiesene Gruppen'), ('AssignedGroupsLabel', 3, 'Assigned groups'),
    ('GroupsLabel', 0, 'Gruppen'), ('GroupsLabel', 3, 'Groups'),
    ('AssignedLanguagesLabel', 0, 'Zugewiesene Sprachen'), ('AssignedLanguagesLabel', 3, 'Assigned languages'),
    ('AddLanguagesButton', 0, 'Sprachen hinzufügen'), ('AddLanguagesButton', 3, 'Add languages'),
    ('LanguagesLabel', 0, 'Sprachen'), ('LanguagesLabel', 3, 'Languages'),
    ('ParentRelationsLabel', 0, 'Übergeordnete Beziehungen'), ('ParentRelationsLabel', 3, 'Parent relations'),
    ('ChildRelationsLabel', 0, 'Untergeordnete Beziehungen'), ('ChildRelationsLabel', 3, 'Child relations'),
    ('InheritingParentRelationsLabel', 0, 'Erbt von'), ('InheritingParentRelationsLabel', 3, 'Inherits from'),
    ('BequeathingChildRelationsLabel', 0, 'Vererbt an'), ('BequeathingChildRelationsLabel', 3, 'Bequeaths to'),
    ('ClassLabel', 0, 'Klasse'), ('ClassLabel', 3, 'Class'),
    ('TypeLabel', 0, 'Typ'), ('TypeLabel', 3, 'Type'),
    ('InheritWorkflow', 0, 'Workflow an Unterobjekte vererben {0}'), ('InheritWorkflow', 3, 'Pass the workflow on to child objects {0}'),
    ('WorkflowManagementLabel', 0, 'Workflow-Verwaltung'), ('WorkflowManagementLabel', 3, 'Workflow management'),
    ('WorkflowControlLabel', 0, 'Workflow-Kontrolle'), ('WorkflowControlLabel', 3, 'Workflow control'),
    ('WorkflowInformationLabel', 0, 'Workflow-Informationen'), ('WorkflowInformationLabel', 3, 'Workflow information'),
    ('DetailsLabel', 0, 'Details'), ('DetailsLabel', 3, 'Details'),
    ('SearchLabel', 0, 'Suchen'), ('SearchLabel', 3, 'Search'),
    ('UserLabel', 0, 'Benutzer'), ('UserLabel', 3, 'User'),
    ('StartDateLabel', 0, 'Start'), ('StartDateLabel', 3, 'Start'),
    ('EndDateLabel', 0, 'Ende'), ('EndDateLabel', 3, 'End'),
    ('RunningLabel', 0, 'Läuft'), ('RunningLabel', 3, 'Running'),
    ('SelectLabel', 0, 'Auswählen'), ('SelectLabel', 3, 'Select'),
    ('RefreshLabel', 0, 'Aktualisieren'), ('RefreshLabel', 3, 'Refresh'),
    ('ExecutableLabel', 0, 'Ausführbar'), ('ExecutableLabel', 3, 'Executable'),
    ('AbortWorkflowLabel', 0, 'Workflow abbrechen'), ('AbortWorkflowLabel', 3, 'Abort workflow'),
    ('ConfirmAbortWorkflowLabel', 0, 'Diesen Workflow abbrechen?'), ('ConfirmAbortWorkflowLabel', 3, 'Abort this workflow?');
-- 013 new pages (SelectPage.aspx, from the page editor's "add subpage"): a page names its template folder in
-- PageLibraryID; the start page's is the rubric "Vorlagen" (1351) with the template page "Artikel" (1352: a container
-- "content" with a field "title" and a link "partner"), standing in German and English as the templates offered must.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (48, 'PageLibraryID');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 3, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'PageLibraryID';
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (1351, 'Vorlagen', 2, 'Vorlagen'), (1352, 'artikel', 3, 'Artikel'), (1353, 'content', 4, 'Inhalt'), (1354, 'title', 5, 'Titel');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (1, 1351, 1, 3, 2), (1351, 1352, 1, 3, 1), (1352, 1353, 1, 3, 1), (1353, 1354, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1351, 0, 0, 'Vorlagen'), (1352, 0, 0, 'Artikel'), (1352, 0, 3, 'Article'), (1352, 14, 0, 'templates/start.aspx');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1351, 1354, 1, 0, 'LongText'), (1352, 1354, 1, 3, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (1351, 'Neuer Artikel'), (1352, 'New article');
-- A link (SelectLink.aspx) is internal (Intern 'True': its Value is a page id) or not, and opens in its Target.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (32, 'Intern'), (22, 'Target');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 12, obj_prop_field_id, 0, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Intern', 'Target');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1357, 'partner', 12, 'Partner');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1353, 1357, 1, 3, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1357, 1, 0, 'http://www.example.com/'), (1357, 1, 3, 'http://www.example.com/'), (1357, 0, 0, 'Mehr'), (1357, 0, 3, 'More');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 3, obj_prop_field_id, 0, '1351' FROM OBJ_PROP_FIELD WHERE propertyname = 'PageLibraryID';
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id)
    SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE o.obj_id BETWEEN 1351 AND 1357;
-- The administrator's user (1) may read and write (mode 2, Obj.WritePermission) the seeded web, its pages and parts and
-- the page templates, so that the editors open them for editing.
INSERT INTO OBJ_USER (user_id, obj_id, mode)
    SELECT 1, obj_id, 2 FROM OBJ WHERE obj_id IN (1, 2, 3) OR obj_id BETWEEN 4401 AND 4415 OR obj_id BETWEEN 1351 AND 1357;
-- The list "news" (4406) has its master entry (relation type 2: what ObjAdmin.AddEntry copies for a new entry, as the list
-- import does for each row): a container with the field "headline".
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1355, 'entry', 4, 'Eintrag'), (1356, 'headline', 5, 'Schlagzeile');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (4406, 1355, 2, 3, 0), (1355, 1356, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (1355, 0), (1355, 3), (1356, 0), (1356, 3);
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 1355, 2), (1, 1356, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (1356, 0, 0, 'Schlagzeile'), (1356, 0, 3, 'Headline');
-- A list's properties that 039's list editor reads: a search row over its columns (ContainerSetListSearch) and rows to
-- load from a procedure of the installation (SelectDataStoreProcedure: LoadContainerData.aspx).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (397, 'ContainerSetListSearch'), (120, 'SelectDataStoreProcedure');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 7, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('ContainerSetListSearch', 'SelectDataStoreProcedure');
-- and its page size (the pager), its import and export (ListImportExport.aspx), images and files uploaded as its rows
-- (tool_FileBulkUpload.aspx), its "Load" button (LoadContainerSet) and the column button of a list not locked ("false").
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (3907, 'PageSize'), (3908, 'AllowImportExport'), (3909, 'AllowImageImport'), (3910, 'AllowFileUpload'), (3911, 'Load Button');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (7, 3907, 1, 1), (7, 3908, 1, 1), (7, 3909, 1, 1), (7, 3910, 1, 1), (7, 3911, 1, 1), (7, 41, 1, 1);
-- 039's survey questions in the page editor (page.aspx?page_id=19750, the survey of 044's block): the survey, its parts,
-- question and answers stand in German (0) and English (3), as the editor opens a page and shows a part only in its
-- language, and the administrator may write them.
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (19750, 0), (19750, 3), (19751, 0), (19751, 3), (19752, 0), (19752, 3),
    (19753, 0), (19753, 3), (19754, 0), (19754, 3), (19755, 0), (19755, 3), (19756, 0), (19756, 3), (19757, 0), (19757, 3);
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 19750, 2), (1, 19751, 2), (1, 19752, 2), (1, 19753, 2), (1, 19754, 2),
    (1, 19755, 2), (1, 19756, 2), (1, 19757, 2);
-- A survey question's (class 44) type, its matrix (a matrix question's rows share its MatrixId), its required flag and a
-- matrix row's text, which the survey editor saves (SaveSurveyQuestions) and its matrix rows' buttons copy and delete.
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (3901, 'QuestionType'), (3902, 'MultipleAnswer'), (3903, 'MatrixId'), (3904, 'MatrixRow'), (3905, 'AnswerRequired'), (3906, 'DetailQuestion');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (44, 3901, 1, 1), (44, 3902, 1, 1), (44, 3903, 1, 1), (44, 3904, 1, 1), (44, 3905, 1, 1), (44, 3906, 0, 1);
-- 013 users, RSS: the role that CUContact gives a CU user it makes (role 0), the rights that EditCUContact shows (columns of CU_CONTACT; "internal" only to an internal login);
-- the properties of an RSS feed (class 40) that RSSAdmin edits and 005 RSS writes.
INSERT INTO ROLE (role_id, rolename, status) VALUES (0, 'Benutzer', 1);
INSERT INTO CU_PERMISSION (permission_name, position, internal) VALUES
    ('partadmin', 1, 0), ('imageadmin', 2, 0), ('pictureDisable', 3, 0), ('fileadmin', 4, 0), ('fileDisable', 5, 0),
    ('setExecutable', 6, 0), ('CopyNewsletter', 7, 0), ('NewsletterStatistic', 8, 0), ('NewsletterTestPersonSetting', 9, 0),
    ('DragNDropNavigation', 10, 0), ('ExtranetUserAdmin', 11, 0), ('internal', 12, 1);
-- The administrator deletes a newsletter that has not been sent (page.aspx; 1: only such, 2: a sent one goes offline)
-- and copies a newsletter into its outbox.
UPDATE CU_CONTACT SET DeleteNewsLetter = 1, CopyNewsletter = 1 WHERE contact_id = 1;
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (33, 'Link'), (16, 'Copyright'), (49, 'ImageURL'), (301, 'ItemTitle'), (303, 'ItemLink'), (304, 'ItemDate'), (372, 'ItemAuthor'),
    (371, 'ItemCategory'), (302, 'ItemDescription'), (373, 'ItemOutputCategory'), (69, 'Author');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 40, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Link', 'Copyright', 'Author', 'ImageURL',
        'Filename', 'Template', 'ItemTitle', 'ItemLink', 'ItemDate', 'ItemAuthor', 'ItemCategory', 'ItemDescription',
        'ItemOutputCategory');
-- A feed (19921, class 40) in the part "feed" (19920) of the page "about" (4414): the part's RSSFeed button opens
-- RSSAdmin.aspx for it, which offers the fields of its first list's (19922) first entry; RSS.aspx?Page_id=19921 writes
-- the list's entries (19923, 19924, each with a field "title"), linked to the feed's Link.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (19920, 'feed', 4, 'Feed'), (19921, 'rss', 40, 'Neuigkeiten'), (19922, 'entries', 7, 'Einträge'),
    (19923, 'entry1', 4, 'Eintrag 1'), (19924, 'entry2', 4, 'Eintrag 2'), (19925, 'title', 5, 'Titel'), (19926, 'title', 5, 'Titel');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (4414, 19920, 1, 3, 1), (19920, 19921, 1, 3, 1), (19921, 19922, 1, 3, 1), (19922, 19923, 1, 3, 1), (19922, 19924, 1, 3, 2),
    (19923, 19925, 1, 3, 1), (19924, 19926, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id)
    SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE o.obj_id BETWEEN 19920 AND 19926;
INSERT INTO OBJ_USER (user_id, obj_id, mode) SELECT 1, obj_id, 2 FROM OBJ WHERE obj_id BETWEEN 19920 AND 19926;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19920, 0, 0, 'Feed'), (19920, 0, 3, 'Feed'), (19921, 0, 0, 'Neuigkeiten'), (19921, 0, 3, 'News'),
    (19925, 0, 0, 'Titel'), (19925, 0, 3, 'Title'), (19926, 0, 0, 'Titel'), (19926, 0, 3, 'Title'), (19921, 33, 0, 'http://www.example.com/');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19921, 19925, 1, 0, 'LongText'), (19922, 19925, 1, 3, 'LongText'), (19923, 19926, 1, 0, 'LongText'), (19924, 19926, 1, 3, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (19921, 'Neuer Katalog'), (19922, 'New catalogue'), (19923, 'Tag der offenen Tür'), (19924, 'Open day');
-- the texts of the user, group, newsletter, RSS and XML screens (German 0, English 3).
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('AccessRightLabel', 0, 'Zugriffsrechte'), ('AccessRightLabel', 3, 'Access rights'),
    ('AddButton', 0, 'Hinzufügen'), ('AddButton', 3, 'Add'),
    ('AddressLabel', 0, 'Adresse'), ('AddressLabel', 3, 'Address'),
    ('AuthorLabel', 0, 'Autor'), ('AuthorLabel', 3, 'Author'),
    ('CityLabel', 0, 'Ort'), ('CityLabel', 3, 'City'),
    ('ConfirmPasswordLabel', 0, 'Passwort bestätigen'), ('ConfirmPasswordLabel', 3, 'Confirm password'),
    ('ContactInformationLabel', 0, 'Kontaktangaben'), ('ContactInformationLabel', 3, 'Contact information'),
    ('ContentLanguageLabel', 0, 'Inhaltssprache'), ('ContentLanguageLabel', 3, 'Content language'),
    ('DeleteUserLabel', 0, 'Benutzer löschen'), ('DeleteUserLabel', 3, 'Delete user'),
    ('DescriptionLabel', 0, 'Beschreibung'), ('DescriptionLabel', 3, 'Description'),
    ('EditGroupLabel', 0, 'Gruppe bearbeiten'), ('EditGroupLabel', 3, 'Edit group'),
    ('EmailLabel', 0, 'E-Mail'), ('EmailLabel', 3, 'E-mail'),
    ('ExportButton', 0, 'Exportieren'), ('ExportButton', 3, 'Export'),
    ('FilesRenamedLabel', 0, 'Umbenannte Dateien:'), ('FilesRenamedLabel', 3, 'Renamed files:'),
    ('FirstNameLabel', 0, 'Vorname'), ('FirstNameLabel', 3, 'First name'),
    ('FolderLabel', 0, 'Ordner'), ('FolderLabel', 3, 'Folder'),
    ('ForwardAnswersButton', 0, 'Antworten weiterleiten'), ('ForwardAnswersButton', 3, 'Forward replies'),
    ('GroupDeleteMessage', 0, 'Die Gruppe hat noch Benutzer.'), ('GroupDeleteMessage', 3, 'The group still has users.'),
    ('GroupDeleteSuccessLabel', 0, 'Die Gruppe wurde gelöscht.'), ('GroupDeleteSuccessLabel', 3, 'The group was deleted.'),
    ('GroupSaveMessage', 0, 'Diese Gruppe gibt es schon.'), ('GroupSaveMessage', 3, 'This group exists already.'),
    ('GroupSaveSuccessLabel', 0, 'Die Gruppe wurde gespeichert.'), ('GroupSaveSuccessLabel', 3, 'The group was saved.'),
    ('GroupsLabel', 0, 'Gruppen'), ('GroupsLabel', 3, 'Groups'),
    ('ImageURLLabel', 0, 'Bild-URL'), ('ImageURLLabel', 3, 'Image URL'),
    ('ImportNewVersionMessage', 0, 'Die Datei stammt aus einer neueren Version.'), ('ImportNewVersionMessage', 3, 'The file comes from a newer version.'),
    ('ImportOKMessage', 0, 'Der Import ist abgeschlossen.'), ('ImportOKMessage', 3, 'The import is done.'),
    ('ImportOldVersionMessage', 0, 'Die Datei stammt aus einer älteren Version.'), ('ImportOldVersionMessage', 3, 'The file comes from an older version.'),
    ('ItemPropertiesLabel', 0, 'Einträge'), ('ItemPropertiesLabel', 3, 'Items'),
    ('LastNameLabel', 0, 'Nachname'), ('LastNameLabel', 3, 'Last name'),
    ('MailforwardConfirmationMessage', 0, 'Die Antworten werden weitergeleitet.'), ('MailforwardConfirmationMessage', 3, 'The replies are being forwarded.'),
    ('MinPasswordLengthLabel', 0, 'Mindestlänge des Passworts:'), ('MinPasswordLengthLabel', 3, 'Minimum password length:'),
    ('MinUsernameLengthLabel', 0, 'Mindestlänge des Benutzernamens:'), ('MinUsernameLengthLabel', 3, 'Minimum user name length:'),
    ('NewGroupLabel', 0, 'Neue Gruppe'), ('NewGroupLabel', 3, 'New group'),
    ('NoReplyLabel', 0, 'Automatische Antwort'), ('NoReplyLabel', 3, 'Automatic reply'),
    ('NoReplyMessageLabel', 0, 'Text'), ('NoReplyMessageLabel', 3, 'Text'),
    ('NoReplySenderAliasLabel', 0, 'Absendername'), ('NoReplySenderAliasLabel', 3, 'Sender name'),
    ('NoReplySubjectLabel', 0, 'Betreff'), ('NoReplySubjectLabel', 3, 'Subject'),
    ('NormalUserLabel', 0, 'Für alle Benutzer'), ('NormalUserLabel', 3, 'For all users'),
    ('PasswordLabel', 0, 'Passwort'), ('PasswordLabel', 3, 'Password'),
    ('PasswordsNotMatchLabel', 0, 'Die Passwörter stimmen nicht überein.'), ('PasswordsNotMatchLabel', 3, 'The passwords do not match.'),
    ('PermissionLabel', 0, 'Rechte'), ('PermissionLabel', 3, 'Rights'),
    ('ProgramLanguageLabel', 0, 'Programmsprache'), ('ProgramLanguageLabel', 3, 'Program language'),
    ('ProjectLibraryLabel', 0, 'Projekt'), ('ProjectLibraryLabel', 3, 'Project'),
    ('ModuleStandardLibraryLabel', 0, 'Standardmodule'), ('ModuleStandardLibraryLabel', 3, 'Standard modules'),
    ('ModuleExtendedLibraryLabel', 0, 'Erweiterte Module'), ('ModuleExtendedLibraryLabel', 3, 'Extended modules'),
    ('RSSPropertiesLabel', 0, 'RSS-Feed'), ('RSSPropertiesLabel', 3, 'RSS feed'),
    ('ReturnMailForwardingLabel', 0, 'Weiterleitung der Rückläufer'), ('ReturnMailForwardingLabel', 3, 'Return mail forwarding'),
    ('RoleLabel', 0, 'Rolle'), ('RoleLabel', 3, 'Role'),
    ('SearchContactLabel', 0, 'Kontakt suchen'), ('SearchContactLabel', 3, 'Find contact'),
    ('SelectionLabel', 0, 'Auswahl'), ('SelectionLabel', 3, 'Selection'),
    ('SelectTitleLabel', 0, 'Titelfeld'), ('SelectTitleLabel', 3, 'Title field'),
    ('SelectLinkLabel', 0, 'Linkfeld'), ('SelectLinkLabel', 3, 'Link field'),
    ('SelectDateLabel', 0, 'Datumsfeld'), ('SelectDateLabel', 3, 'Date field'),
    ('SelectAuthorLabel', 0, 'Autorfeld'), ('SelectAuthorLabel', 3, 'Author field'),
    ('SelectCategoryLabel', 0, 'Kategoriefeld'), ('SelectCategoryLabel', 3, 'Category field'),
    ('SendAsAttachmentLabel', 0, 'Als Anhang senden'), ('SendAsAttachmentLabel', 3, 'Send as attachment'),
    ('UpdateButton', 0, 'Aktualisieren'), ('UpdateButton', 3, 'Update'),
    ('UserDataLabel', 0, 'Benutzerdaten'), ('UserDataLabel', 3, 'User data'),
    ('UserDetailLabel', 0, 'Benutzerdetails'), ('UserDetailLabel', 3, 'User details'),
    ('UserLoeschenMessage', 0, 'Soll dieser Benutzer gelöscht werden?'), ('UserLoeschenMessage', 3, 'Delete this user?'),
    ('UserManagementLabel', 0, 'Benutzerverwaltung'), ('UserManagementLabel', 3, 'User management'),
    ('UsernameExistedLabel', 0, 'Diesen Benutzernamen gibt es schon.'), ('UsernameExistedLabel', 3, 'This user name exists already.'),
    ('UsernameLabel', 0, 'Benutzername'), ('UsernameLabel', 3, 'User name'),
    ('XMLLibraryLabel', 0, 'XML-Bibliothek'), ('XMLLibraryLabel', 3, 'XML library'),
    ('XMLLibraryTabLabel', 0, 'Bibliothek'), ('XMLLibraryTabLabel', 3, 'Library'),
    ('automaticLabel', 0, 'Sofort weiterleiten'), ('automaticLabel', 3, 'Forward at once'),
    ('partadminLabel', 0, 'Teile verwalten'), ('partadminLabel', 3, 'Manage parts'),
    ('imageadminLabel', 0, 'Bilder verwalten'), ('imageadminLabel', 3, 'Manage images'),
    ('ImageDisableLabel', 0, 'Bilder gesperrt'), ('ImageDisableLabel', 3, 'Images locked'),
    ('fileadminLabel', 0, 'Dateien verwalten'), ('fileadminLabel', 3, 'Manage files'),
    ('fileDisableLabel', 0, 'Dateien gesperrt'), ('fileDisableLabel', 3, 'Files locked'),
    ('setExecutableLabel', 0, 'Freigeben'), ('setExecutableLabel', 3, 'Release'),
    ('NewsletterStatisticLabel', 0, 'Newsletter-Statistik'), ('NewsletterStatisticLabel', 3, 'Newsletter statistics'),
    ('NewsletterTestPersonSettingLabel', 0, 'Testpersonen'), ('NewsletterTestPersonSettingLabel', 3, 'Test persons'),
    ('DragNDropNavigationLabel', 0, 'Navigation verschieben'), ('DragNDropNavigationLabel', 3, 'Drag and drop navigation'),
    ('ExtranetUserAdminLabel', 0, 'Extranet-Benutzer verwalten'), ('ExtranetUserAdminLabel', 3, 'Manage extranet users'),
    ('internalLabel', 0, 'Intern'), ('internalLabel', 3, 'Internal');
-- 013 newsletters (PlainText.aspx, ArchiveNewsletter.aspx): a delivery (1360, class 21) under the web, whose
-- TemplateServer (this machine's public site; start.sh fills in the port) renders its newsletters, with one
-- newsletter (1361, class 23) whose PlainTextTemplate is the start page's template.
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (21, 11, 1, 1);
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (71, 'PlainTextTemplate');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 23, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'PlainTextTemplate';
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1360, 'Versand', 21, 'Versand'), (1361, 'Newsletter1', 23, 'Newsletter 1');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, 1360, 1, 1, 90), (1360, 1361, 1, 1, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (1360, 0), (1360, 3), (1361, 0), (1361, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1360, 0, 0, 'Versand'), (1360, 11, 0, '127.0.0.1:@HTTP_PORT@'), (1361, 0, 0, 'Newsletter 1');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 1361, obj_prop_field_id, 0, '/templates/start.aspx' FROM OBJ_PROP_FIELD WHERE propertyname = 'PlainTextTemplate';
-- A newsletter outbox (19900, class 22) in the delivery project "Versand" (1360, class 21, whose TemplateServer PlainText.aspx
-- reads for the newsletters under it): its template folder (19901, class 2, its first child) holds the
-- newsletter template "Vorlage" (19902, class 23) with its part (19903). page.aspx's Copy of a newsletter copies it
-- into the nearest outbox above (005 Newsletter.GetOutbox), 005's CreateNewsletter into its folder's parent, and 001's
-- selection criteria list an outbox's templates from its first folder.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (19900, 'Postausgang', 22, 'Postausgang'), (19901, 'Vorlagen', 2, 'Vorlagen'), (19902, 'Vorlage', 23, 'Vorlage'),
    (19903, 'inhalt', 4, 'Inhalt');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (1360, 19900, 1, 3, 2), (19900, 19901, 1, 3, 1), (19901, 19902, 1, 3, 1), (19902, 19903, 1, 3, 1);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES
    (19900, 0), (19900, 3), (19901, 0), (19901, 3), (19902, 0), (19902, 3), (19903, 0), (19903, 3);
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 19900, 2), (1, 19901, 2), (1, 19902, 2), (1, 19903, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19900, 0, 0, 'Postausgang'), (19900, 0, 3, 'Outbox'), (19901, 0, 0, 'Vorlagen'), (19901, 0, 3, 'Templates'),
    (19902, 0, 0, 'Vorlage'), (19902, 0, 3, 'Template'), (19903, 0, 0, 'Inhalt'), (19903, 0, 3, 'Content');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 19902, obj_prop_field_id, 0, '/templates/start.aspx' FROM OBJ_PROP_FIELD WHERE propertyname = 'PlainTextTemplate';
-- 013 individual content (SelectionIndividualContent, page.aspx, 044's CUObjectSet with the setting NLIndivContent): an
-- entry names in IndividualContent whom it is meant for (1 contacts, 2 conditions, 3 both); the setting is on in a fresh
-- install (each application caches the settings: one added later reaches the public site's mails only after its restart).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (668, 'IndividualContent');
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('NLIndivContent', '1');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 4, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'IndividualContent';
-- 013 blog (BlogOverview.aspx): a blog (1362, class 90) under the web names its library of blog page templates
-- (BlogPageLibraryId: the folder 1363 with the template "Blogbeitrag", 1364) and the folder its entries go to
-- (BlogFolderId: 1365); BlogOverview's "new entry" copies a template there.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (284, 'BlogPageLibraryId'), (285, 'BlogFolderId');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 90, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('BlogPageLibraryId', 'BlogFolderId');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1362, 'Blog', 90, 'Blog'), (1363, 'Blogvorlagen', 2, 'Blogvorlagen'),
    (1364, 'Blogbeitrag', 91, 'Blogbeitrag'), (1365, 'Beitraege', 2, 'Beiträge');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 1362, 1, 1, 91), (1362, 1363, 1, 1, 1), (1363, 1364, 1, 1, 1), (1362, 1365, 1, 1, 2);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES
    (1362, 0), (1362, 3), (1363, 0), (1363, 3), (1364, 0), (1364, 3), (1365, 0), (1365, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1362, 0, 0, 'Blog'), (1363, 0, 0, 'Blogvorlagen'), (1364, 0, 0, 'Blogbeitrag'), (1365, 0, 0, 'Beiträge');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 1362, obj_prop_field_id, 0, CASE propertyname WHEN 'BlogPageLibraryId' THEN '1363' ELSE '1365' END
    FROM OBJ_PROP_FIELD WHERE propertyname IN ('BlogPageLibraryId', 'BlogFolderId');
-- The blog page template "Blogbeitrag" (1364) holds the entry's content (1367, ContainerType 2: the blog editor's parts, saved
-- together) with its text part (1368: the title field, BlogContentType 1), its settings part (1370, ContainerType 3: author,
-- theme and tags, classes 92-94, which save into Value) and the page that Publish writes under the entry's title (1366, file
-- name [BlogTitle].html); the blog's authors and themes.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (280, 'BlogContentType');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES
    (92, 1, 1, 1), (93, 1, 1, 1), (94, 1, 0, 1), (5, 280, 1, 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1366, 'beitrag', 3, 'Beitrag'), (1367, 'inhalt', 4, 'Inhalt'),
    (1368, 'text', 4, 'Text'), (1369, 'titel', 5, 'Titel'), (1370, 'einstellungen', 4, 'Einstellungen'), (1371, 'autor', 92, 'Autor'),
    (1372, 'thema', 93, 'Thema'), (1373, 'schlagworte', 94, 'Schlagwörter');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1364, 1367, 1, 1, 1), (1367, 1368, 1, 1, 1),
    (1368, 1369, 1, 1, 1), (1364, 1370, 1, 1, 2), (1370, 1371, 1, 1, 1), (1370, 1372, 1, 1, 2), (1370, 1373, 1, 1, 3), (1364, 1366, 1, 1, 3);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l
    WHERE o.obj_id BETWEEN 1366 AND 1373;
INSERT INTO OBJ_USER (user_id, obj_id, mode) SELECT 1, obj_id, 2 FROM OBJ WHERE obj_id = 1364 OR obj_id BETWEEN 1366 AND 1373;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (1366, 0, 0, 'Beitrag'), (1366, 14, 0, '/templates/start.aspx'), (1366, 20, 0, '[BlogTitle].html'), (1367, 0, 0, 'Inhalt'),
    (1367, 46, 0, '2'), (1368, 0, 0, 'Text'), (1369, 0, 0, 'Titel'), (1369, 280, 0, '1'), (1370, 0, 0, 'Einstellungen'),
    (1370, 46, 0, '3'), (1371, 0, 0, 'Autor'), (1372, 0, 0, 'Thema'), (1373, 0, 0, 'Schlagwörter');
INSERT INTO BLOG_Base_Author (BLOG_Base_Author_Id, fk_contact_id, Firstname, Surname) VALUES (1, 1, 'Ada', 'Admin'), (2, NULL, 'Gerd', 'Gast');
INSERT INTO BLOG_Base_Theme (BLOG_Base_Theme_Id, ParentThemeId, Position) VALUES (1, 0, 1), (2, 1, 1), (3, 0, 2);
INSERT INTO BLOG_Base_Theme_Lang (fk_BLOG_Base_Theme_Id, LanguageId, Theme) VALUES (1, 0, 'Forschung'), (1, 3, 'Research'),
    (2, 0, 'Technik'), (2, 3, 'Technology'), (3, 0, 'Veranstaltungen'), (3, 3, 'Events');
-- the entry's date in its settings part (1374, class 14, BlogContentType 20: BlogUtil takes it as the entry's date), shown in
-- the page editor with its calendar (DateField: property calendar 1) in the format DateFormat 1 (dd.mm.yyyy)
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT n FROM (SELECT 'calendar' AS n UNION ALL SELECT 'DateFormat')
    WHERE n NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 14, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('calendar', 'DateFormat', 'BlogContentType');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (1374, 'datum', 14, 'Datum');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1370, 1374, 1, 1, 4);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (1374, 0), (1374, 3);
INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, 1374, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT 1374, obj_prop_field_id, 0,
    CASE propertyname WHEN 'Caption' THEN 'Datum' WHEN 'BlogContentType' THEN '20' ELSE '1' END
    FROM OBJ_PROP_FIELD WHERE propertyname IN ('Caption', 'calendar', 'DateFormat', 'BlogContentType');
-- 013 labels of the part history (PartHistory.aspx), the newsletter text and archive, the directory pages and the
-- blog overview.
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('ChangeTimestampButton', 0, 'Zeitpunkt wählen'), ('ChangeTimestampButton', 3, 'Choose a time'),
    ('BackToLatestLabel', 0, 'Zur aktuellen Fassung'), ('BackToLatestLabel', 3, 'Back to the latest version'),
    ('OfLabel', 0, 'vom'), ('OfLabel', 3, 'of'), ('ChangedByLabel', 0, 'geändert von'), ('ChangedByLabel', 3, 'changed by'),
    ('ElementWasChangedTitle', 0, 'Geändert'), ('ElementWasChangedTitle', 3, 'Changed'),
    ('ElementWasCreatedTitle', 0, 'Erstellt'), ('ElementWasCreatedTitle', 3, 'Created'),
    ('ElementWasDeletedTitle', 0, 'Gelöscht'), ('ElementWasDeletedTitle', 3, 'Deleted'),
    ('DateTimeLabel', 0, 'Datum'), ('DateTimeLabel', 3, 'Date'),
    ('RenmenexDeliveryLabel', 0, 'Newsletter-Archiv'), ('RenmenexDeliveryLabel', 3, 'Newsletter archive'),
    ('NewsletterLabel', 0, 'Newsletter'), ('NewsletterLabel', 3, 'Newsletter'),
    ('ResultGridLabel', 0, 'Gefunden:'), ('ResultGridLabel', 3, 'Found:'),
    ('SelectFolderLabel', 0, 'Alle Ordner'), ('SelectFolderLabel', 3, 'All folders'),
    ('CreatedLabel', 0, 'Erstellt'), ('CreatedLabel', 3, 'Created'), ('PreviewLabel', 0, 'Vorschau'), ('PreviewLabel', 3, 'Preview'),
    ('LastUserLabel', 0, 'Zuletzt bearbeitet von'), ('LastUserLabel', 3, 'Last edited by'),
    ('DateLabel', 0, 'Datum'), ('DateLabel', 3, 'Date'), ('FromLabel', 0, 'von'), ('FromLabel', 3, 'from'),
    ('ToLabel', 0, 'bis'), ('ToLabel', 3, 'to'), ('namelabel', 0, 'Name'), ('namelabel', 3, 'Name'),
    ('filetemplatepath', 0, 'Vorlagenpfad'), ('filetemplatepath', 3, 'Template path'), ('pathlabel', 0, 'Pfad'), ('pathlabel', 3, 'Path'),
    ('lblIsGuestHeader', 0, 'Gastautor'), ('lblIsGuestHeader', 3, 'Guest author'),
    ('lblBlogDateTime', 0, 'Datum'), ('lblBlogDateTime', 3, 'Date'),
    ('ThemeLabel', 0, 'Thema'), ('ThemeLabel', 3, 'Theme'), ('TagLabel', 0, 'Schlagwort'), ('TagLabel', 3, 'Tag');
-- 013 a field's width (Cols, 3 as 003's PropHelper numbers it, beside its Rows): the page editor's "add column" stores it,
-- 005 Field draws the box by it.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (3, 'Cols');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (5, 3, 1, 1);
-- 013 directory pages: a page (class 3) is a directory page by PageAsFileDirectory (1, 2), its folder's name DirectoryName;
-- with PageDirectorySearchModifyActive 1 the page editor opens File_Directory_Search.aspx for it (ids as in 003's PropHelper).
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (130, 'PageAsFileDirectory'), (131, 'DirectoryName'), (138, 'PageDirectorySearchModifyActive');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (3, 130, 1, 1), (3, 131, 1, 1), (3, 138, 1, 1);
-- end 013
-- 037 Renmenex.Reporting: the states of a time entry (reporting = 1: offered when time is entered), its
-- profitability types, as 033's time entry lists them, the states of a project (1 active), and the
-- administrator's rights in the reporting tool.
INSERT INTO REPORT_STATE_TYPE (report_state_type_id, state_name, reporting) VALUES
    (1, 'Erfasst', 1), (2, 'Freigegeben', 1), (3, 'Verrechnet', 0);
INSERT INTO REPORT_PROFITABILITY_TYPE (report_profitability_type_id, profitability_name) VALUES
    (1, 'Verrechenbar'), (2, 'Nicht verrechenbar'), (3, 'Kulanz');
INSERT INTO PROJECT_STATE_TYPE (project_state_type_id, state_name) VALUES (1, 'Aktiv'), (2, 'Abgeschlossen');
-- the administrator leads the reporting: team leader, project manager, accounting, report administrator
UPDATE CU_CONTACT SET reporting_role = 2, projectmanager = 1, reporting = 1, report_role_id = 10 WHERE username = 'admin';
-- end 037

-- 001 Contact (the CU back end's address screens, /ContentUpdate/tool/address/): the kind of contact a new
-- address starts as (1 person, 2 company).
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('AddressType', '1');
-- The contact mask (class 31) at the top of the object tree, whose events say what the address editor may do
-- (add, update, delete, add employees): each allowed event has a workflow, here the standard one for all roles. The
-- events ConfirmContact and RejectContact offer a contact waiting for confirmation (status 2) to the workflow connected
-- to them (contactworkflow.aspx); none is connected in a fresh install.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (101, 'Kontakte', 31, 'Kontakte');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1, 101, 1, 3, 2);
INSERT INTO EVENT (event_id, eventname, class_id) VALUES
    (101, 'Contact-AddNew', 31), (102, 'Contact-Update', 31), (103, 'Contact-Delete', 31), (104, 'Contact-AddNewEmployee', 31),
    (105, 'ConfirmContact', 31), (106, 'RejectContact', 31);
INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, active) VALUES
    (101, 1, 101, -1, 1), (101, 1, 102, -1, 1), (101, 1, 103, -1, 1), (101, 1, 104, -1, 1);
-- A person to find and edit in the address screens (country 1, Switzerland, by its id as Contact saves it).
INSERT INTO NL_CONTACT (contact_id, fk_salutation_id, firstname, surname, email, fk_language_id, username, password,
    company, address_1, city, postalcode, countrycode, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) VALUES
    (101, 2, 'Carla', 'Kontaktova', 'carla.kontaktova@example.com', 0, 'carla', 'Carla2024', 'Kontor GmbH',
     'Marktgasse 1', 'Thun', '3600', '1', 3, 1, 1);
-- the address editor's messages (Renmenex.Contact.Labelling)
INSERT INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES
    ('messageSave', 0, 'Die Adresse wurde gespeichert.'), ('messageSave', 3, 'The address has been saved.'),
    ('messageSave2', 0, 'Diese E-Mail-Adresse ist bereits vergeben.'), ('messageSave2', 3, 'This e-mail address is already in use.'),
    ('messageSearch', 0, 'Kontakte gefunden'), ('messageSearch', 3, 'contacts found');
-- the address screens' titles and the product search's texts (Renmenex.Labelling)
INSERT INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('ContactLabel', 0, 'Kontakt'), ('ContactLabel', 3, 'Contact'),
    ('ContactSearchTitleLabel', 0, 'Kontaktsuche'), ('ContactSearchTitleLabel', 3, 'Contact search'),
    ('SearchButton', 0, 'Suchen'), ('SearchButton', 3, 'Search'),
    ('SerialLabel', 0, 'Seriennummer'), ('SerialLabel', 3, 'Serial number'),
    ('SearchErrorMessage', 0, 'Bitte mindestens ein Suchfeld ausfüllen.'), ('SearchErrorMessage', 3, 'Please fill in at least one search field.'),
    ('ConfirmContactButton', 0, 'Bestätigen'), ('ConfirmContactButton', 3, 'Confirm'),
    ('RejectContactButton', 0, 'Ablehnen'), ('RejectContactButton', 3, 'Reject');
-- a few Swiss postcodes for the postcode lookup
INSERT INTO NL_POSTALCODE (postal_code, city, fk_Country_Id) VALUES
    ('3000', 'Bern', 1), ('3600', 'Thun', 1), ('3700', 'Spiez', 1), ('8000', 'Zürich', 1);
-- an order of hers with a serial and a licence number, which the contact search by product finds her by
INSERT INTO SHOP_ORDER (order_id, contact_id, status, created, orderDate) VALUES
    (101, 101, 1, '2024-03-01 10:00:00', '2024-03-01 10:00:00');
INSERT INTO SHOP_ORDER_PRODUCT (order_id, product_id, quantity, price, total, serial, licence) VALUES
    (101, 0, 1, 0, 0, 'SN-4711', 'LIC-0815');
-- SendSMS: the topic "Messen" takes SMS recipients; Sami has a mobile number and subscribed to it (topic 2 of
-- category 2), so an SMS to it is queued for him; the info code the SMS replies carry.
UPDATE NL_TOPICS SET smsrecipient = 1 WHERE topics_id = 2;
INSERT INTO NL_CONTACT (contact_id, fk_salutation_id, firstname, surname, email, fk_language_id, mobile, city,
    fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) VALUES
    (102, 1, 'Sami', 'Simser', 'sami.simser@example.com', 0, '+41 79 555 01 02', 'Bern', 3, 1, 1);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id) VALUES (102, 2, 1, 1);
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('smsinfo', 'INFO');
-- the states a contact's login can be given (SecureAreaLogin)
INSERT INTO CONT_Code_ActiveState (CONT_Code_ActiveState_id, ActiveState, Hide) VALUES
    (0, 'Nicht aktiviert', 0), (1, 'Aktiv', 0), (2, 'Gesperrt', 0);
-- login form 1, whose password rule 048 seeds (FORM_Base_PasswordRule), as FormManagement lists it
INSERT INTO FORM_Data_FormDefinition (form_data_formdefinition_id, password_length_int, password_length_max, password_history_check,
    password_expire, password_incl_character, password_incl_number, password_incl_specialcharacter, password_incl_upperlowercase,
    password_failed_try, password_expire_notify) VALUES (1, 8, 20, 3, 0, 1, 1, 0, 0, 3, 0);
INSERT INTO FORM_Data_FormDefinition_Lang (fk_form_data_formdefinition_id, fk_language_id, FormName) VALUES
    (1, 0, 'Extranet'), (1, 3, 'Extranet');
-- the form fields in their panels and places as ChangePosition shows them, with their captions
UPDATE NL_FORMFIELD SET description = formfield;
UPDATE NL_FORM_FORMFIELD SET panelposition = position,
    panel = (SELECT fk_panel_id FROM NL_FORMFIELD WHERE formfield_id = NL_FORM_FORMFIELD.fk_formfield_id);
-- the contact's activity screen (activity.aspx) shows its activity, offer, product (order), newsletter, competition and
-- survey tabs (tb 0 to 5)
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('Activity', '1'), ('Products', '1'), ('Newsletter', '1'), ('Wettbewerb', '1'),
    ('Activity -> Tab-Umfrage', '1');
-- the installation's own company (setting CompanyID), whose staff with a CU login (Anna, the administrator's contact)
-- the activities and offers are given to as responsible
INSERT INTO NL_CONTACT (contact_id, company, email, fk_language_id, city, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id)
    VALUES (103, 'Eigenfirma AG', 'info@eigenfirma.example.com', 0, 'Bern', 3, 2, 1);
INSERT INTO NL_RELATION (parent_contact_id, child_contact_id) VALUES (103, 1);
-- 001 contact screens (ContactCategories offers persons the topics of object 2 and companies those of object 3,
-- which 019 and 036 seed): the panels and descriptions of the address form's (1) fields, whose labels
-- AddressLabelling edits, with their labels; Carla as a back-end user (login carla / Carla2024), whose own profile
-- ChangePassword edits.
INSERT OR IGNORE INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES
    ('SalutationID', 0, 'Anrede'), ('SalutationID', 3, 'Salutation'), ('FirstName', 0, 'Vorname'), ('FirstName', 3, 'First name'),
    ('SurName', 0, 'Nachname'), ('SurName', 3, 'Last name'), ('Email', 0, 'E-Mail'), ('Email', 3, 'E-mail'),
    ('Company', 0, 'Firma'), ('Company', 3, 'Company'), ('City', 0, 'Ort'), ('City', 3, 'City');
INSERT INTO CU_CONTACT (contact_id, username, password, role_id, UILanguage_id, ContentLanguage_id, Status, Active)
    VALUES (101, 'carla', 'Carla2024', 2, 0, 0, 1, 1);
INSERT INTO CU_CONTACT_USER (contact_id, user_id, status) VALUES (101, 1, 1);
-- their texts (Renmenex.Labelling; a key another part seeds first stays as it is)
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('CategorieLabel', 0, 'Kategorien'), ('CategorieLabel', 3, 'Categories'),
    ('DimensionsLabel', 0, 'Dimensionen'), ('DimensionsLabel', 3, 'Dimensions'),
    ('AddressLabellingLabel', 0, 'Beschriftung der Adressfelder'), ('AddressLabellingLabel', 3, 'Address field labels'),
    ('DeleteErrorMessage', 0, 'Der Eintrag konnte nicht gelöscht werden.'), ('DeleteErrorMessage', 3, 'The entry could not be deleted.'),
    ('NewPasswordSavedLabel', 0, 'Das neue Passwort wurde gespeichert.'), ('NewPasswordSavedLabel', 3, 'The new password has been saved.'),
    ('PasswordsNotMatchLabel', 0, 'Die Passwörter stimmen nicht überein.'), ('PasswordsNotMatchLabel', 3, 'The passwords do not match.'),
    ('MinPasswordLengthLabel', 0, 'Mindestlänge des Passworts:'), ('MinPasswordLengthLabel', 3, 'Minimum password length:'),
    ('AcceptChangeSuccess', 0, 'Die Änderung wurde übernommen.'), ('AcceptChangeSuccess', 3, 'The change has been accepted.'),
    ('DenyChangeSuccess', 0, 'Die Änderung wurde abgelehnt.'), ('DenyChangeSuccess', 3, 'The change has been denied.'),
    ('NoPendingChanges', 0, 'Keine Änderungen zu prüfen.'), ('NoPendingChanges', 3, 'No changes to approve.');
-- a shop category under "Kurse" (025) that a contact's product categories (ContactProductCategories) can take
INSERT INTO SHOP_CATEGORY (category_id, language_id, name, text) VALUES (4, 0, 'Online-Kurse', ''), (4, 3, 'Online courses', '');
INSERT INTO SHOP_CATEGORYRELATION (category_id, childcategory_id, level, status, position) VALUES (3, 4, 2, 1, 1);
-- the categories whose topics the search wizards make from a contact search (ContactCategoriesSearch: 101, type 11)
-- and a product search (ProductCategoriesSearch: 102, type 12), in the back end's default language
INSERT INTO NL_CATEGORIES (categories_id, fk_language_id, categories, type, position) VALUES
    (101, 0, 'Kontaktkriterien', 11, 101), (102, 0, 'Produktkriterien', 12, 102);
-- a contact's change or registration made on a form that asks for approval (its container field
-- UseChangeRequestApproval) waits in the back end's approval queues (PendingContactChanges, PendingNewContacts);
-- Carla's profile link code
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('EnablePendingContactChanges', '1'), ('EnablePendingNewContacts', '1');
UPDATE NL_CONTACT SET code = 'c4rl4k0d3x' WHERE contact_id = 101;
-- the fields and functions of recipient selections: address fields of NL_CONTACT (a text type), equals and contains
INSERT INTO _CUB_sys_ConditionFieldType (_CUB_sys_ConditionFieldType_id, TypeName) VALUES (1, 'Text');
INSERT INTO _CUB_sys_ConditionField (_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFieldType_id, fieldName, position) VALUES
    (1, 1, 'firstname', 1), (2, 1, 'company', 2), (3, 1, 'postalcode', 3), (4, 1, 'city', 4);
INSERT INTO _CUB_sys_ConditionField_Name (fk_CUB_sys_ConditionField_id, fk_CUB_Languages_id, name) VALUES
    (1, 0, 'Vorname'), (1, 3, 'First name'), (2, 0, 'Firma'), (2, 3, 'Company'), (3, 0, 'PLZ'), (3, 3, 'Postal code'),
    (4, 0, 'Ort'), (4, 3, 'City');
INSERT INTO _CUB_sys_ConditionFunction (_CUB_sys_ConditionFunction_id, operator) VALUES (1, '='), (2, 'LIKE');
INSERT INTO _CUB_sys_ConditionFunction_Name (fk_CUB_sys_ConditionFunction_id, fk_CUB_Languages_id, FunctionName) VALUES
    (1, 0, 'ist gleich'), (1, 3, 'equals'), (2, 0, 'enthält'), (2, 3, 'contains');
INSERT INTO _CUB_sys_ConditionFieldFunctionRelation (fk_CUB_sys_ConditionFieldType_id, fk_CUB_sys_ConditionFunction_id) VALUES (1, 1), (1, 2);
-- and the newsletter fields of a criterion of the type Newsletter (036 Condition.GetNewsletterField: the types named
-- 'Newsletter_...'; SelectionCriteria takes the value's kind from the name without 'Newsletter_', 'Receive', 'Open' and
-- 'Sum'): received, opened the chosen newsletter (or one made from the chosen template, ReferenceTemplateID), 1 yes, 0 no
INSERT INTO _CUB_sys_ConditionFieldType (_CUB_sys_ConditionFieldType_id, TypeName) VALUES (2, 'Newsletter_ReceiveBit'), (3, 'Newsletter_OpenBit');
INSERT INTO _CUB_sys_ConditionField (_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFieldType_id, fieldName, position) VALUES
    (5, 2, 'NL_DELIVERY_CONTACT', 5), (6, 3, 'NL_DELIVERY_OPEN', 6);
INSERT INTO _CUB_sys_ConditionField_Name (fk_CUB_sys_ConditionField_id, fk_CUB_Languages_id, name) VALUES
    (5, 0, 'Erhalten'), (5, 3, 'Received'), (6, 0, 'Geöffnet'), (6, 3, 'Opened');
INSERT INTO _CUB_sys_ConditionFieldFunctionRelation (fk_CUB_sys_ConditionFieldType_id, fk_CUB_sys_ConditionFunction_id) VALUES (2, 1), (3, 1);
-- the contact's Info tab (Info.aspx, shown where a page "ContactInfo" exists): its placeholders Left (activities, offers)
-- and Right (orders, categories) with the info controls as the parts' templates
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('ContactInfoShowTab', '1');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (10171, 'ContactInfo', 3, 'Kontaktinfo'),
    (10172, 'Left', 4, 'Links'), (10173, 'Right', 4, 'Rechts'), (10174, 'activities', 4, 'Aktivitäten'),
    (10175, 'categories', 4, 'Kategorien'), (10176, 'orders', 4, 'Bestellungen'),
    (10177, 'offers', 4, 'Angebote');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (10172, 46, 0, '1'), (10173, 46, 0, '1'),
    (10174, 14, 0, '~/tool/address/infocontrols/activityinfo.ascx'),
    (10175, 14, 0, '~/tool/address/infocontrols/activitycategoriesinfo.ascx'),
    (10176, 14, 0, '~/tool/address/infocontrols/OrderInfo.ascx'), (10177, 14, 0, '~/tool/address/infocontrols/OffertInfo.ascx');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (10171, 10172, 1, 3, 1), (10171, 10173, 1, 3, 2), (10172, 10174, 1, 3, 1), (10173, 10176, 1, 3, 1), (10173, 10175, 1, 3, 2),
    (10172, 10177, 1, 3, 2);
-- its documents (DocumentInfo, Right): the contact's documents are entries of the object set "Dokumente" under the contact
-- mask (CR_DOCUMENTTYPE names it), each a copy of its master container with a title, a date and the file
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (10178, 'documents', 4, 'Dokumente'),
    (10181, 'Dokumente', 7, 'Dokumente'), (10182, 'dokument', 4, 'Dokument'), (10183, 'titel', 5, 'Titel'),
    (10184, 'datum', 14, 'Datum'), (10185, 'datei', 9, 'Datei');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 10178, obj_prop_field_id, 0, '~/tool/address/infocontrols/DocumentInfo.ascx' FROM OBJ_PROP_FIELD WHERE propertyname = 'Template';
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT o.obj_id, f.obj_prop_field_id, 0, o.caption FROM OBJ o, OBJ_PROP_FIELD f WHERE o.obj_id BETWEEN 10182 AND 10185 AND f.propertyname = 'Caption';
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (10173, 10178, 1, 3, 3),
    (101, 10181, 1, 3, 1), (10181, 10182, 2, 3, 0), (10182, 10183, 1, 3, 1), (10182, 10184, 1, 3, 2), (10182, 10185, 1, 3, 3);
-- newsletters (class 23) name their selection definition in the property SelectDefReference; the additional selection
-- (criteria) is on, and the administrator may define selections and change criteria (AdditionalSelection 2)
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (390, 'SelectDefReference');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (23, 390, 1, 1);
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('NLAdditionalSelection', '1');
UPDATE CU_CONTACT SET SelectionDefinition = '1', AdditionalSelection = '2' WHERE contact_id = 1;
-- the texts of the criteria's list (NewsletterDefinitionSelection's script: its groups, their relations, a new criterion)
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('SelectionsGroupLabel', 0, 'Gruppe'), ('SelectionsGroupLabel', 3, 'Group'), ('OrLabel', 0, 'oder'), ('OrLabel', 3, 'or'),
    ('AndLabel', 0, 'und'), ('AndLabel', 3, 'and'), ('NewSelectionLabel', 0, 'Neues Kriterium'), ('NewSelectionLabel', 3, 'New criterion');
-- the long salutations the contact overview (ContactOverviewControl) lists and selects, 0 for contacts without one
INSERT OR IGNORE INTO NL_SALUTATIONLONG (salutationLong_id, fk_language_id, salutationLong, salutationLongX, salutationLong_text, fk_sex_id) VALUES
    (0, 0, '', '', '', 0), (0, 3, '', '', '', 0),
    (1, 0, 'Sehr geehrter Herr', 'Sehr geehrte Herren', 'Sehr geehrter Herr', 1), (1, 3, 'Dear Mr', 'Dear Sirs', 'Dear Mr', 1),
    (2, 0, 'Sehr geehrte Frau', 'Sehr geehrte Frauen', 'Sehr geehrte Frau', 2), (2, 3, 'Dear Ms', 'Dear Madams', 'Dear Ms', 2);
-- the languages a topic can be offered in when topics have individual languages (setting individualTopicLanguage)
INSERT INTO _CUB_LANGUAGES_NAME (fk_CUB_Languages_Id, fk_Language_Id, name) VALUES
    (1, 0, 'Deutsch'), (1, 3, 'German'), (2, 0, 'Englisch'), (2, 3, 'English'), (3, 0, 'Französisch'), (3, 3, 'French');
-- the texts of a contact's newsletter overview (NewsletterOverview, on ContactOverview and activity.aspx)
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('AllLabel', 0, 'Alle'), ('AllLabel', 3, 'All'), ('NewsletterLabel', 0, 'Newsletter'), ('NewsletterLabel', 3, 'Newsletter'),
    ('AutoresponderLabel', 0, 'Autoresponder'), ('AutoresponderLabel', 3, 'Autoresponder'), ('TestLabel', 0, 'Test'), ('TestLabel', 3, 'Test'),
    ('TitleLabel', 0, 'Titel'), ('TitleLabel', 3, 'Title'), ('DateOpen', 0, 'Geöffnet'), ('DateOpen', 3, 'Opened'),
    ('ClickLabel', 0, 'Klicks'), ('ClickLabel', 3, 'Clicks'), ('ErrormessageLabel', 0, 'Fehlermeldung'), ('ErrormessageLabel', 3, 'Error message');
-- end 001


-- 008 Renmenex.ContentUpdate.Templates: the workflow task that renders a page's PDF per language (GeneratePdf: the
-- template url, the folder, the file name pattern), loaded from its assembly as Task.loadProcess takes "file;type".
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption, param3caption)
    SELECT MAX(task_id) + 1, 'GeneratePdf', 'RenmenexContentUpdateTemplates.dll;Renmenex.ContentUpdate.Templates.PDF.GeneratePdf',
        'Template', 'Folder', 'Filename' FROM TASK;
-- end 008

-- 024 Renmenex.ContentUpdate.WebServices.Public.Shop: the order number counter (PersistentIntegers 1) one below
-- 025's orderNr_startingNumber, so that the first number handed out is the one the first saved order gets.
INSERT INTO PersistentIntegers (Id, Value) VALUES (1, 999);
-- the order confirmation mail of SaveOrderHandler.CallMailer: the CU container "orderconfirmationlabel" (under the
-- web) with the fields the mail needs, in German (language 0; a field's text in LONGTEXT, its value row 'LongText');
-- the labels and templates not given stay empty.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2401, 'orderconfirmationlabel', 4, 'Bestellbestätigung'), (2402, 'email_subject', 5, 'Betreff'),
    (2403, 'email_template', 5, 'Vorlage'), (2404, 'email_bodyintro', 5, 'Einleitung'),
    (2405, 'email_sendermail', 5, 'Absender'), (2406, 'email_productitemtemplate', 5, 'Produktzeile'),
    (2407, 'email_ordernumber', 5, 'Bestellnummer');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 2401, 1, 3, 24), (2401, 2402, 1, 3, 1), (2401, 2403, 1, 3, 2), (2401, 2404, 1, 3, 3), (2401, 2405, 1, 3, 4),
    (2401, 2406, 1, 3, 5), (2401, 2407, 1, 3, 6);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2402, 2402, 1, 0, 'LongText'), (2403, 2403, 1, 0, 'LongText'), (2404, 2404, 1, 0, 'LongText'),
    (2405, 2405, 1, 0, 'LongText'), (2406, 2406, 1, 0, 'LongText'), (2407, 2407, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (2402, 'Ihre Bestellung'),
    (2403, '<p>[BodyIntro]</p><p>[OrderNumberLabel]: [OrderNumberValue]</p><table>[ProductsList][OrderFees][OrderTaxes]</table><p>[TotalOrderValueLabel]: [TotalOrderValue]</p>[ShippingAddress]'),
    (2404, 'Vielen Dank für Ihre Bestellung.'), (2405, 'shop@example.com'),
    (2406, '<tr><td>[ProductName]</td><td>[Quantity]</td><td>[YourAmount]</td></tr>'), (2407, 'Bestellnummer');
-- The labels the confirmation mail reads beside it: the shopping cart's, the order form's and the order summary's
-- containers (German), the tax, fee and address templates of the mail; the container "part_ordersummary" whose
-- links the card payment's return leads to; the order document's PDF template (the page "bestellung" below, saved to
-- the run's data folder) and the card provider's return addresses (start.sh puts in this machine's port and run folder
-- for @HTTP_PORT@ and @RUN@).
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2410, 'shoppingcartlabel', 4, 'Warenkorb'), (2411, 'cart_product', 5, 'cart_product'),
    (2412, 'cart_quantity', 5, 'cart_quantity'), (2413, 'cart_yourprice', 5, 'cart_yourprice'),
    (2414, 'cart_amount', 5, 'cart_amount'), (2415, 'cart_vat', 5, 'cart_vat'),
    (2416, 'cart_totalproductvalue', 5, 'cart_totalproductvalue'),
    (2417, 'cart_smallordersurcharge', 5, 'cart_smallordersurcharge'),
    (2418, 'cart_shippingcosts', 5, 'cart_shippingcosts'), (2419, 'cart_taxes', 5, 'cart_taxes'),
    (2420, 'cart_totalordervalue', 5, 'cart_totalordervalue'),
    (2421, 'cart_NotFinalPriceInformation', 5, 'cart_NotFinalPriceInformation'),
    (2430, 'orderformlabel', 4, 'Bestellformular'), (2431, 'form_billingtitle', 5, 'form_billingtitle'),
    (2432, 'form_shippingtitle', 5, 'form_shippingtitle'), (2433, 'form_salutation', 5, 'form_salutation'),
    (2434, 'form_firstname', 5, 'form_firstname'), (2435, 'form_lastname', 5, 'form_lastname'),
    (2436, 'form_companyname', 5, 'form_companyname'), (2437, 'form_department', 5, 'form_department'),
    (2438, 'form_street', 5, 'form_street'), (2439, 'form_postbox', 5, 'form_postbox'),
    (2440, 'form_postalcode', 5, 'form_postalcode'), (2441, 'form_city', 5, 'form_city'),
    (2442, 'form_country', 5, 'form_country'), (2443, 'form_phone', 5, 'form_phone'),
    (2444, 'form_email', 5, 'form_email'), (2445, 'form_customercard', 5, 'form_customercard'),
    (2450, 'ordersummarylabel', 4, 'Bestellübersicht'), (2451, 'summary_paymenttitle', 5, 'summary_paymenttitle'),
    (2452, 'summary_error_payment', 5, 'summary_error_payment'), (2408, 'email_taxtemplate', 5, 'email_taxtemplate'),
    (2409, 'email_feetemplate', 5, 'email_feetemplate'), (2470, 'email_addresstemplate', 5, 'email_addresstemplate'),
    (2471, 'email_addressitemtemplate', 5, 'email_addressitemtemplate'),
    (2472, 'email_orderdatetime', 5, 'email_orderdatetime'), (2460, 'part_ordersummary', 4, 'Bestellabschluss'),
    (2461, 'redirect_doorder_success', 12, 'Bestellt'), (2462, 'redirect_doorder_fail', 12, 'Fehlgeschlagen');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 2410, 1, 3, 10), (2410, 2411, 1, 3, 1), (2410, 2412, 1, 3, 2), (2410, 2413, 1, 3, 3), (2410, 2414, 1, 3, 4),
    (2410, 2415, 1, 3, 5), (2410, 2416, 1, 3, 6), (2410, 2417, 1, 3, 7), (2410, 2418, 1, 3, 8), (2410, 2419, 1, 3, 9),
    (2410, 2420, 1, 3, 10), (2410, 2421, 1, 3, 11), (2, 2430, 1, 3, 30), (2430, 2431, 1, 3, 1), (2430, 2432, 1, 3, 2),
    (2430, 2433, 1, 3, 3), (2430, 2434, 1, 3, 4), (2430, 2435, 1, 3, 5), (2430, 2436, 1, 3, 6), (2430, 2437, 1, 3, 7),
    (2430, 2438, 1, 3, 8), (2430, 2439, 1, 3, 9), (2430, 2440, 1, 3, 10), (2430, 2441, 1, 3, 11),
    (2430, 2442, 1, 3, 12), (2430, 2443, 1, 3, 13), (2430, 2444, 1, 3, 14), (2430, 2445, 1, 3, 15),
    (2, 2450, 1, 3, 50), (2450, 2451, 1, 3, 1), (2450, 2452, 1, 3, 2), (2401, 2408, 1, 3, 7), (2401, 2409, 1, 3, 8),
    (2401, 2470, 1, 3, 9), (2401, 2471, 1, 3, 10), (2401, 2472, 1, 3, 11), (2, 2460, 1, 3, 60), (2460, 2461, 1, 3, 1),
    (2460, 2462, 1, 3, 2);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2411, 2411, 1, 0, 'LongText'), (2412, 2412, 1, 0, 'LongText'), (2413, 2413, 1, 0, 'LongText'),
    (2414, 2414, 1, 0, 'LongText'), (2415, 2415, 1, 0, 'LongText'), (2416, 2416, 1, 0, 'LongText'),
    (2417, 2417, 1, 0, 'LongText'), (2418, 2418, 1, 0, 'LongText'), (2419, 2419, 1, 0, 'LongText'),
    (2420, 2420, 1, 0, 'LongText'), (2421, 2421, 1, 0, 'LongText'), (2431, 2431, 1, 0, 'LongText'),
    (2432, 2432, 1, 0, 'LongText'), (2433, 2433, 1, 0, 'LongText'), (2434, 2434, 1, 0, 'LongText'),
    (2435, 2435, 1, 0, 'LongText'), (2436, 2436, 1, 0, 'LongText'), (2437, 2437, 1, 0, 'LongText'),
    (2438, 2438, 1, 0, 'LongText'), (2439, 2439, 1, 0, 'LongText'), (2440, 2440, 1, 0, 'LongText'),
    (2441, 2441, 1, 0, 'LongText'), (2442, 2442, 1, 0, 'LongText'), (2443, 2443, 1, 0, 'LongText'),
    (2444, 2444, 1, 0, 'LongText'), (2445, 2445, 1, 0, 'LongText'), (2451, 2451, 1, 0, 'LongText'),
    (2452, 2452, 1, 0, 'LongText'), (2408, 2408, 1, 0, 'LongText'), (2409, 2409, 1, 0, 'LongText'),
    (2470, 2470, 1, 0, 'LongText'), (2471, 2471, 1, 0, 'LongText'), (2472, 2472, 1, 0, 'LongText');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2461, 1, 0, '/templates/start.aspx'), (2462, 1, 0, '/templates/start.aspx');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (2411, 'Produkt'), (2412, 'Menge'), (2413, 'Ihr Preis'), (2414, 'Betrag'), (2415, 'MwSt.'),
    (2416, 'Total Produkte'), (2417, 'Mindermengenzuschlag'), (2418, 'Versandkosten'), (2419, 'MwSt.'),
    (2420, 'Total'), (2421, 'Preis auf Anfrage'), (2431, 'Rechnungsadresse'), (2432, 'Lieferadresse'),
    (2433, 'Anrede'), (2434, 'Vorname'), (2435, 'Nachname'), (2436, 'Firma'), (2437, 'Abteilung'), (2438, 'Strasse'),
    (2439, 'Postfach'), (2440, 'PLZ'), (2441, 'Ort'), (2442, 'Land'), (2443, 'Telefon'), (2444, 'E-Mail'),
    (2445, 'Kundenkarte'), (2451, 'Zahlungsart'), (2452, 'Die Zahlung ist fehlgeschlagen.'),
    (2408, '<tr><td>[Taxes] [TaxVAT]%</td><td>[TaxValue]</td></tr>'),
    (2409, '<tr><td>[Label]</td><td>[Value]</td></tr>'), (2470, '<h4>[Title]</h4><table>[Items]</table>'),
    (2471, '<tr><td>[Label]</td><td>[Value]</td></tr>'), (2472, 'Bestelldatum');
-- The order document: the page "bestellung" of the web (landing template), whose title carries the placeholders that
-- PDFGenerator fills in; its address ends in "&", as PDFGenerator appends "?OrderId=..." to it.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2480, 'bestellung', 3, 'Bestellung'), (2481, 'content', 4, 'Inhalt'), (2482, 'title', 5, 'Titel');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 2480, 1, 3, 80), (2480, 2481, 1, 3, 1), (2481, 2482, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 2480, obj_prop_field_id, 0, '/templates/landing.aspx' FROM OBJ_PROP_FIELD WHERE propertyname = 'Template';
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (2480, 0, 0, 'Bestellung');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value])
    SELECT 2480 + l.id, 2482, obj_prop_field_id, l.id, 'LongText' FROM OBJ_PROP_FIELD, (SELECT 0 AS id UNION ALL SELECT 3) l
    WHERE propertyname = 'Value';
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (2480, 'Bestellung {{OrderNr}}'), (2483, 'Order {{OrderNr}}');
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (2480, 0), (2480, 3);
INSERT INTO Template_PDF (Name, DocumentPath, SaveFolder, SaveFilename, UsableInOrdersOverview, UsableInContactOrders) VALUES
    ('Bestellung', 'http://127.0.0.1:@HTTP_PORT@/templates/landing.aspx?Page_id=2480&', '@RUN@/data', 'Bestellung-{{OrderNr}}', 1, 1);
INSERT INTO SHOP_SETTINGS (shop_setting_key, shop_setting_value) VALUES
    ('postfinance_accept_url', 'http://127.0.0.1:@HTTP_PORT@/WebServices/Public/Shop/SaveOrderHandler.ashx?paymentSuccess=1'),
    ('postfinance_decline_url', 'http://127.0.0.1:@HTTP_PORT@/WebServices/Public/Shop/SaveOrderHandler.ashx?paymentSuccess=0');
-- end 024

-- 029 Renmenex.ContentProperty.Web (with its library 002): the application runs as the CU back end, not as the
-- intranet (ContentProperty_IntranetEnvironmentRunning false), so properties go to the database, not to ~/Xml.
INSERT INTO UNDA_Settings (fk_CORE_Base_Client_id, SettingKey, SettingValue) VALUES (0, 'ContentProperty_IntranetEnvironmentRunning', 'false');
INSERT INTO UNDA_Settings (fk_CORE_Base_Client_id, SettingKey, SettingValue) VALUES (0, 'ContentProperty_DefaultDocumentTypeId', '0');
-- The property set of the seed's web (object 2) that its pages edit (Home/Index?propertyBasicId=1).
INSERT INTO UNDA_Code_PropertyBasic (UNDA_Code_PropertyBasic_id, fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_Web, Active) VALUES (1, 0, 2, 1);
INSERT INTO UNDA_Code_PropertyBasic_Lang (fk_UNDA_Code_PropertyBasic_id, fk_CORE_Code_Language_id, PropertySettingName) VALUES (1, 0, 'Inhaltseigenschaften');
INSERT INTO UNDA_Code_PropertyBasic_Lang (fk_UNDA_Code_PropertyBasic_id, fk_CORE_Code_Language_id, PropertySettingName) VALUES (1, 3, 'Content properties');
-- Its one block "Content" with the fields name and date of the content.
INSERT INTO UNDA_Code_PropertyField (UNDA_Code_PropertyField_id, FieldKey, FieldName, FieldType) VALUES (1, 'CoFi_ContentName', 'ContentName', 'Textbox');
INSERT INTO UNDA_Code_PropertyField (UNDA_Code_PropertyField_id, FieldKey, FieldName, FieldType) VALUES (2, 'CoFi_DateContent', 'DateContent', 'Date');
INSERT INTO UNDA_Code_PropertyStructure (UNDA_Code_PropertyStructure_id, fk_UNDA_Code_PropertyBasic_id, [Column], Position) VALUES (1, 1, 1, 1);
INSERT INTO UNDA_Code_PropertyStructure_Lang VALUES (1, 0, 'Inhalt');
INSERT INTO UNDA_Code_PropertyStructure_Lang VALUES (1, 3, 'Content');
INSERT INTO UNDA_Code_PropertyDetail (UNDA_Code_PropertyDetail_id, fk_UNDA_Code_PropertyStructure_id, fk_UNDA_Code_PropertyField_id, Mandatory, Position) VALUES (1, 1, 1, 1, 1);
INSERT INTO UNDA_Code_PropertyDetail (UNDA_Code_PropertyDetail_id, fk_UNDA_Code_PropertyStructure_id, fk_UNDA_Code_PropertyField_id, Mandatory, Position) VALUES (2, 1, 2, 0, 2);
INSERT INTO UNDA_Code_PropertyDetail_Lang (fk_UNDA_Code_PropertyDetail_id, fk_CORE_Code_Language_id, FieldLabel) VALUES (1, 0, 'Name');
INSERT INTO UNDA_Code_PropertyDetail_Lang (fk_UNDA_Code_PropertyDetail_id, fk_CORE_Code_Language_id, FieldLabel) VALUES (1, 3, 'Name');
INSERT INTO UNDA_Code_PropertyDetail_Lang (fk_UNDA_Code_PropertyDetail_id, fk_CORE_Code_Language_id, FieldLabel) VALUES (2, 0, 'Datum');
INSERT INTO UNDA_Code_PropertyDetail_Lang (fk_UNDA_Code_PropertyDetail_id, fk_CORE_Code_Language_id, FieldLabel) VALUES (2, 3, 'Date');
-- The intranet that the data exchange notifies and asks for the directory, 013's Sync.ashx and CleanUpIntranetFiles call:
-- the stand-in stubs/Intranet of the public site on this run's port.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('Intranet_WS_Root', 'http://127.0.0.1:@HTTP_PORT@/Intranet/Directory.ashx');
-- A content list "news" (2901) of the web with two news pages (2902, 2903) shown through the template
-- /templates/contentproperty.aspx (011's property controls), their saved properties (name, date, a shared theme)
-- and their entries in the list's publish list.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2901, 'news', 3, 'News'), (2902, 'first-news', 3, 'Erste Meldung'), (2903, 'second-news', 3, 'Zweite Meldung');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 2901, 1, 3, 9), (2901, 2902, 1, 3, 1), (2901, 2903, 1, 3, 2);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2901, 14, 0, '/templates/start.aspx'), (2902, 14, 0, '/templates/contentproperty.aspx'), (2903, 14, 0, '/templates/contentproperty.aspx'),
    (2901, 0, 0, 'News'), (2902, 0, 0, 'Erste Meldung'), (2902, 0, 3, 'First news'), (2903, 0, 0, 'Zweite Meldung'), (2903, 0, 3, 'Second news'),
    (2905, 20, 0, 'jahresbericht.pdf'), (2905, 31, 0, 'pdf');
-- The news list's document list (object set 2904) with the annual report (2905) as an upload enters it.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (2904, 'documents', 7, 'Dokumente'), (2905, 'report', 9, 'Jahresbericht');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2901, 2904, 1, 3, 3), (2904, 2905, 1, 3, 1);
INSERT INTO UNDA_Data_Publish_ListDocument (UNDA_Data_Publish_ListDocument_Id, fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_List, fk_UNDA_Data_Obj_Id_Document, UploadOrigin, Version, FileType, FileSize, FileDate)
    VALUES (2901, 0, 2904, 2905, 1, 1, 'pdf', 120400, '2026-03-01 00:00:00');
INSERT INTO UNDA_Data_Publish_ListDocument_Lang (fk_UNDA_Data_Publish_ListDocument_Id, fk_CORE_Code_Language_id, FileName, FilePath, Legend)
    VALUES (2901, 0, 'jahresbericht.pdf', '/files/', 'Jahresbericht 2025');
INSERT INTO UNDA_Base_ContentThemes (UNDA_Base_ContentThemes_id, fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_Web, Active, isPublic, Hide) VALUES (2901, 0, 2, 1, 1, 0);
INSERT INTO UNDA_Base_ContentThemes_Lang (fk_UNDA_Base_ContentThemes_id, fk_CORE_Code_Language_id, Theme, Hide) VALUES (2901, 0, 'Forschung', 0), (2901, 3, 'Research', 0);
INSERT INTO UNDA_Data_ObjContent_Properties (UNDA_Data_ObjContent_Properties_id, fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, isSelectionDefinition, Date_Content, Date_PropCreate, Hide) VALUES
    (2902, 0, 2902, 0, '2026-03-02 00:00:00', '2026-03-02 09:00:00', 0), (2903, 0, 2903, 0, '2026-03-05 00:00:00', '2026-03-05 09:00:00', 0);
INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName, Hide) VALUES
    (2902, 0, 'Erste Meldung', 0), (2902, 3, 'First news', 0), (2903, 0, 'Zweite Meldung', 0), (2903, 3, 'Second news', 0);
INSERT INTO UNDA_Data_ObjContent_Themes (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentThemes_id, Hide) VALUES (0, 2902, 2901, 0), (0, 2903, 2901, 0);
INSERT INTO UNDA_Data_Publish_ListPage (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_List, fk_UNDA_Data_Obj_id_Page, fk_CORE_Code_Language_id, Date_Content, Title, IsNew, Hide) VALUES
    (0, 2901, 2902, 0, '2026-03-02 00:00:00', 'Erste Meldung', 1, 0), (0, 2901, 2903, 0, '2026-03-05 00:00:00', 'Zweite Meldung', 1, 0);
-- The news pages' property set (their object property ContentPropertyID: the set 1 whose labels 011's CUPropFieldLabel shows).
-- A page has it (Obj.ContentProperties reads it: 029's Data/CreateContentPage saves a new page's title through it).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (150, 'ContentPropertyID');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (3, 150, 1, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (2902, 150, 0, '1'), (2903, 150, 0, '1');
-- The list and its pages stand in German (0) and English (3), as the page editor checks before it opens a page (and with
-- it their frame of /ContentProperty/).
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (2901, 0), (2901, 3), (2902, 0), (2902, 3), (2903, 0), (2903, 3);
-- Each news page's "only content" sub-page (template /templates/page_onlyContent.aspx: its container "content"), which
-- 011's preview lists fetch for each entry.
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2906, 'content', 3, 'Erste Meldung'), (2907, 'content', 3, 'Zweite Meldung'), (2908, 'content', 4, 'Inhalt'),
    (2909, 'content', 4, 'Inhalt'), (2910, 'title', 5, 'Titel'), (2911, 'title', 5, 'Titel');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2902, 2906, 1, 3, 1), (2903, 2907, 1, 3, 1), (2906, 2908, 1, 3, 1), (2907, 2909, 1, 3, 1), (2908, 2910, 1, 3, 1), (2909, 2911, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2906, 14, 0, '/templates/page_onlyContent.aspx'), (2907, 14, 0, '/templates/page_onlyContent.aspx');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2910, 2910, 1, 0, 'LongText'), (2911, 2911, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (2910, 'Erste Meldung: Forschung'), (2911, 'Zweite Meldung: Forschung');
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id)
    SELECT o.obj_id, l.id FROM OBJ o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE o.obj_id BETWEEN 2906 AND 2911;
-- The list's selection definition (a page's object property ContentPropertySelectionDefID names it): its settings
-- page size and order, which 011's CUPageContentList takes over the markup's.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (370, 'ContentPropertySelectionDefID');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (3, 370, 1, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (2901, 370, 0, '2901');
INSERT INTO UNDA_Data_ObjContent_Properties (UNDA_Data_ObjContent_Properties_id, fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, isSelectionDefinition, Date_Content, Version, Hide)
    VALUES (2901, 0, 2901, 1, '2026-03-01 00:00:00', 1, 0);
INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName, ContentTitle, Hide) VALUES (2901, 0, 'News', 'News', 0);
INSERT INTO UNDA_Data_ObjContent_Settings (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, ContentPropFieldKey, Value)
    VALUES (0, 2901, 'CoFi_Settings_PageSize', '10'), (0, 2901, 'CoFi_Settings_SortBy', 'Date desc');
-- end 029

-- 019 Renmenex.PublicForms.UI: the lookup lists of the public forms' address fields start with an empty choice
-- (id 0, which a form's range validator refuses where it makes the field mandatory), in German (0) and English (3).
INSERT INTO NL_TITLE (title_id, fk_language_id, title) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_SEX (sex_id, fk_language_id, sex, sex_abbr, fk_sexidentifier_id) VALUES (0, 0, '', '', 0), (0, 3, '', '', 0);
INSERT INTO NL_POSITION (position_id, fk_language_id, position_name) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_JOB (job_id, fk_language_id, job) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_BRANCH (branch_id, fk_language_id, branch) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_DEPARTEMENT (departement_id, fk_language_id, departement) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_MaritalStatus (marital_status_id, fk_language_id, marital_status) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_INVESTORTYPE (investorType_Id, fk_language_id, investorType) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_Region (region_id, fk_language_id, region) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_DISTRICT (district_id, fk_language_id, district) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_EMPLOYEES (employees_id, employees) VALUES (0, '');
INSERT INTO NL_SUPPLEMENT1 (supplement_id, fk_language_id, supplement) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_SUPPLEMENT2 (supplement_id, fk_language_id, supplement) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_SUPPLEMENT3 (supplement_id, fk_language_id, supplement) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_SUPPLEMENT4 (supplement_id, fk_language_id, supplement) VALUES (0, 0, ''), (0, 3, '');
INSERT INTO NL_COUNTRY (country_id, fk_language_id, country, position) VALUES (0, 0, '', 3), (0, 3, '', 3);
-- The topics the newsletter forms 1 and 2 offer (the topic control lists a form's topics by its id).
INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked, visible) VALUES
    (1, 1, 0, 1), (1, 2, 0, 1), (1, 3, 0, 1), (2, 1, 0, 1), (2, 2, 0, 1);
-- 019 labels: the CU label objects the public forms load by name (containers under the web, their fields' texts
-- in LONGTEXT, German 0 and English 3; ids from 19001): for the forms 1 and 2 nl_registration_A_<form> (page title,
-- footer), _B_ (form texts, button), _C_ (topics), _D_ (thanks page), _E_ (the confirmation mail: Sender, Alias,
-- Subject, Text; form 2's Text holds the [DoubleOptInURL] link to doi.aspx); the profile's nl_common_A_/_B_ (title,
-- navigation), nl_address_A_/_B_ (address page), nl_discharge_A_/_B_/_C_ (unsubscription); and user_reg_doi,
-- user_reg_activ, user_reg_doi2 (doi.aspx).
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (19001, 'nl_registration_A_1', 4, 'nl_registration_A_1'), (19002, 'TitleLabel', 5, 'TitleLabel'),
    (19003, 'FooterLabel', 5, 'FooterLabel'), (19004, 'nl_registration_B_1', 4, 'nl_registration_B_1'),
    (19005, 'TitleLabel', 5, 'TitleLabel'), (19006, 'IntroLabel', 5, 'IntroLabel'),
    (19007, 'Text1Label', 5, 'Text1Label'), (19008, 'AdviceHeaderText', 5, 'AdviceHeaderText'),
    (19009, 'AdviceToolTipLabel', 5, 'AdviceToolTipLabel'), (19010, 'SaveButton', 5, 'SaveButton'),
    (19011, 'nl_registration_C_1', 4, 'nl_registration_C_1'), (19012, 'TitleLabel', 5, 'TitleLabel'),
    (19013, 'AdviceCategoryLabel', 5, 'AdviceCategoryLabel'),
    (19014, 'nl_registration_D_1', 4, 'nl_registration_D_1'), (19015, 'TitleLabel', 5, 'TitleLabel'),
    (19016, 'TextLabel', 5, 'TextLabel'), (19017, 'nl_registration_E_1', 4, 'nl_registration_E_1'),
    (19018, 'Korrekt', 5, 'Korrekt'), (19019, 'Sender', 5, 'Sender'), (19020, 'Alias', 5, 'Alias'),
    (19021, 'Subject', 5, 'Subject'), (19022, 'Text', 5, 'Text'),
    (19023, 'nl_registration_A_2', 4, 'nl_registration_A_2'), (19024, 'TitleLabel', 5, 'TitleLabel'),
    (19025, 'FooterLabel', 5, 'FooterLabel'), (19026, 'nl_registration_B_2', 4, 'nl_registration_B_2'),
    (19027, 'TitleLabel', 5, 'TitleLabel'), (19028, 'IntroLabel', 5, 'IntroLabel'),
    (19029, 'Text1Label', 5, 'Text1Label'), (19030, 'AdviceHeaderText', 5, 'AdviceHeaderText'),
    (19031, 'AdviceToolTipLabel', 5, 'AdviceToolTipLabel'), (19032, 'SaveButton', 5, 'SaveButton'),
    (19033, 'nl_registration_C_2', 4, 'nl_registration_C_2'), (19034, 'TitleLabel', 5, 'TitleLabel'),
    (19035, 'AdviceCategoryLabel', 5, 'AdviceCategoryLabel'),
    (19036, 'nl_registration_D_2', 4, 'nl_registration_D_2'), (19037, 'TitleLabel', 5, 'TitleLabel'),
    (19038, 'TextLabel', 5, 'TextLabel'), (19039, 'nl_registration_E_2', 4, 'nl_registration_E_2'),
    (19040, 'Korrekt', 5, 'Korrekt'), (19041, 'Sender', 5, 'Sender'), (19042, 'Alias', 5, 'Alias'),
    (19043, 'Subject', 5, 'Subject'), (19044, 'Text', 5, 'Text'), (19045, 'nl_common_A_1', 4, 'nl_common_A_1'),
    (19046, 'TitleLabel', 5, 'TitleLabel'), (19047, 'FooterLabel', 5, 'FooterLabel'),
    (19048, 'nl_common_B_1', 4, 'nl_common_B_1'), (19049, 'InfoTitleLabel', 5, 'InfoTitleLabel'),
    (19050, 'NaviTitleLabel', 5, 'NaviTitleLabel'), (19051, 'Address', 5, 'Address'),
    (19052, 'AddressVisible', 5, 'AddressVisible'), (19053, 'Categories', 5, 'Categories'),
    (19054, 'CategoriesVisible', 5, 'CategoriesVisible'), (19055, 'Unsubscribe', 5, 'Unsubscribe'),
    (19056, 'UnsubscribeVisible', 5, 'UnsubscribeVisible'), (19057, 'nl_address_A_1', 4, 'nl_address_A_1'),
    (19058, 'TitleLabel', 5, 'TitleLabel'), (19059, 'IntroLabel', 5, 'IntroLabel'),
    (19060, 'TextLabel', 5, 'TextLabel'), (19061, 'nl_address_B_1', 4, 'nl_address_B_1'),
    (19062, 'SaveButton', 5, 'SaveButton'), (19063, 'CancelButton', 5, 'CancelButton'),
    (19064, 'InformationSaveLabel', 5, 'InformationSaveLabel'), (19065, 'AdviceHeaderLabel', 5, 'AdviceHeaderLabel'),
    (19066, 'AdviceToolTipLabel', 5, 'AdviceToolTipLabel'), (19067, 'AdviceEmailLabel', 5, 'AdviceEmailLabel'),
    (19068, 'nl_discharge_A_1', 4, 'nl_discharge_A_1'), (19069, 'TitleLabel', 5, 'TitleLabel'),
    (19070, 'TextLabel', 5, 'TextLabel'), (19071, 'nl_discharge_B_1', 4, 'nl_discharge_B_1'),
    (19072, 'CategoriesInfoLabel', 5, 'CategoriesInfoLabel'),
    (19073, 'NewsletterInfoLabel', 5, 'NewsletterInfoLabel'), (19074, 'CategoriesButton', 5, 'CategoriesButton'),
    (19075, 'NewsletterButton', 5, 'NewsletterButton'), (19076, 'nl_discharge_C_1', 4, 'nl_discharge_C_1'),
    (19077, 'DischargeTitleLabel', 5, 'DischargeTitleLabel'),
    (19078, 'DischargeQuestionLabel', 5, 'DischargeQuestionLabel'),
    (19079, 'DischargeOKButton', 5, 'DischargeOKButton'), (19080, 'DischargeNOKButton', 5, 'DischargeNOKButton'),
    (19081, 'nl_common_A_2', 4, 'nl_common_A_2'), (19082, 'TitleLabel', 5, 'TitleLabel'),
    (19083, 'FooterLabel', 5, 'FooterLabel'), (19084, 'nl_common_B_2', 4, 'nl_common_B_2'),
    (19085, 'InfoTitleLabel', 5, 'InfoTitleLabel'), (19086, 'NaviTitleLabel', 5, 'NaviTitleLabel'),
    (19087, 'Address', 5, 'Address'), (19088, 'AddressVisible', 5, 'AddressVisible'),
    (19089, 'Categories', 5, 'Categories'), (19090, 'CategoriesVisible', 5, 'CategoriesVisible'),
    (19091, 'Unsubscribe', 5, 'Unsubscribe'), (19092, 'UnsubscribeVisible', 5, 'UnsubscribeVisible'),
    (19093, 'nl_address_A_2', 4, 'nl_address_A_2'), (19094, 'TitleLabel', 5, 'TitleLabel'),
    (19095, 'IntroLabel', 5, 'IntroLabel'), (19096, 'TextLabel', 5, 'TextLabel'),
    (19097, 'nl_address_B_2', 4, 'nl_address_B_2'), (19098, 'SaveButton', 5, 'SaveButton'),
    (19099, 'CancelButton', 5, 'CancelButton'), (19100, 'InformationSaveLabel', 5, 'InformationSaveLabel'),
    (19101, 'AdviceHeaderLabel', 5, 'AdviceHeaderLabel'), (19102, 'AdviceToolTipLabel', 5, 'AdviceToolTipLabel'),
    (19103, 'AdviceEmailLabel', 5, 'AdviceEmailLabel'), (19104, 'nl_discharge_A_2', 4, 'nl_discharge_A_2'),
    (19105, 'TitleLabel', 5, 'TitleLabel'), (19106, 'TextLabel', 5, 'TextLabel'),
    (19107, 'nl_discharge_B_2', 4, 'nl_discharge_B_2'), (19108, 'CategoriesInfoLabel', 5, 'CategoriesInfoLabel'),
    (19109, 'NewsletterInfoLabel', 5, 'NewsletterInfoLabel'), (19110, 'CategoriesButton', 5, 'CategoriesButton'),
    (19111, 'NewsletterButton', 5, 'NewsletterButton'), (19112, 'nl_discharge_C_2', 4, 'nl_discharge_C_2'),
    (19113, 'DischargeTitleLabel', 5, 'DischargeTitleLabel'),
    (19114, 'DischargeQuestionLabel', 5, 'DischargeQuestionLabel'),
    (19115, 'DischargeOKButton', 5, 'DischargeOKButton'), (19116, 'DischargeNOKButton', 5, 'DischargeNOKButton'),
    (19117, 'user_reg_doi', 4, 'user_reg_doi'), (19118, 'TitleLabel', 5, 'TitleLabel'),
    (19119, 'IntroLabel', 5, 'IntroLabel'), (19120, 'ActivButton', 5, 'ActivButton'),
    (19121, 'DeleteLabel', 5, 'DeleteLabel'), (19122, 'DeleteButton', 5, 'DeleteButton'),
    (19123, 'FooterLabel', 5, 'FooterLabel'), (19124, 'user_reg_activ', 4, 'user_reg_activ'),
    (19125, 'IntroLabel', 5, 'IntroLabel'), (19126, 'user_reg_doi2', 4, 'user_reg_doi2'),
    (19127, 'InLabel', 5, 'InLabel'), (19128, 'OutLabel', 5, 'OutLabel');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 19001, 1, 3, 19), (19001, 19002, 1, 3, 1), (19001, 19003, 1, 3, 2), (2, 19004, 1, 3, 20),
    (19004, 19005, 1, 3, 1), (19004, 19006, 1, 3, 2), (19004, 19007, 1, 3, 3), (19004, 19008, 1, 3, 4),
    (19004, 19009, 1, 3, 5), (19004, 19010, 1, 3, 6), (2, 19011, 1, 3, 21), (19011, 19012, 1, 3, 1),
    (19011, 19013, 1, 3, 2), (2, 19014, 1, 3, 22), (19014, 19015, 1, 3, 1), (19014, 19016, 1, 3, 2),
    (2, 19017, 1, 3, 23), (19017, 19018, 1, 3, 1), (19017, 19019, 1, 3, 2), (19017, 19020, 1, 3, 3),
    (19017, 19021, 1, 3, 4), (19017, 19022, 1, 3, 5), (2, 19023, 1, 3, 24), (19023, 19024, 1, 3, 1),
    (19023, 19025, 1, 3, 2), (2, 19026, 1, 3, 25), (19026, 19027, 1, 3, 1), (19026, 19028, 1, 3, 2),
    (19026, 19029, 1, 3, 3), (19026, 19030, 1, 3, 4), (19026, 19031, 1, 3, 5), (19026, 19032, 1, 3, 6),
    (2, 19033, 1, 3, 26), (19033, 19034, 1, 3, 1), (19033, 19035, 1, 3, 2), (2, 19036, 1, 3, 27),
    (19036, 19037, 1, 3, 1), (19036, 19038, 1, 3, 2), (2, 19039, 1, 3, 28), (19039, 19040, 1, 3, 1),
    (19039, 19041, 1, 3, 2), (19039, 19042, 1, 3, 3), (19039, 19043, 1, 3, 4), (19039, 19044, 1, 3, 5),
    (2, 19045, 1, 3, 29), (19045, 19046, 1, 3, 1), (19045, 19047, 1, 3, 2), (2, 19048, 1, 3, 30),
    (19048, 19049, 1, 3, 1), (19048, 19050, 1, 3, 2), (19048, 19051, 1, 3, 3), (19048, 19052, 1, 3, 4),
    (19048, 19053, 1, 3, 5), (19048, 19054, 1, 3, 6), (19048, 19055, 1, 3, 7), (19048, 19056, 1, 3, 8),
    (2, 19057, 1, 3, 31), (19057, 19058, 1, 3, 1), (19057, 19059, 1, 3, 2), (19057, 19060, 1, 3, 3),
    (2, 19061, 1, 3, 32), (19061, 19062, 1, 3, 1), (19061, 19063, 1, 3, 2), (19061, 19064, 1, 3, 3),
    (19061, 19065, 1, 3, 4), (19061, 19066, 1, 3, 5), (19061, 19067, 1, 3, 6), (2, 19068, 1, 3, 33),
    (19068, 19069, 1, 3, 1), (19068, 19070, 1, 3, 2), (2, 19071, 1, 3, 34), (19071, 19072, 1, 3, 1),
    (19071, 19073, 1, 3, 2), (19071, 19074, 1, 3, 3), (19071, 19075, 1, 3, 4), (2, 19076, 1, 3, 35),
    (19076, 19077, 1, 3, 1), (19076, 19078, 1, 3, 2), (19076, 19079, 1, 3, 3), (19076, 19080, 1, 3, 4),
    (2, 19081, 1, 3, 36), (19081, 19082, 1, 3, 1), (19081, 19083, 1, 3, 2), (2, 19084, 1, 3, 37),
    (19084, 19085, 1, 3, 1), (19084, 19086, 1, 3, 2), (19084, 19087, 1, 3, 3), (19084, 19088, 1, 3, 4),
    (19084, 19089, 1, 3, 5), (19084, 19090, 1, 3, 6), (19084, 19091, 1, 3, 7), (19084, 19092, 1, 3, 8),
    (2, 19093, 1, 3, 38), (19093, 19094, 1, 3, 1), (19093, 19095, 1, 3, 2), (19093, 19096, 1, 3, 3),
    (2, 19097, 1, 3, 39), (19097, 19098, 1, 3, 1), (19097, 19099, 1, 3, 2), (19097, 19100, 1, 3, 3),
    (19097, 19101, 1, 3, 4), (19097, 19102, 1, 3, 5), (19097, 19103, 1, 3, 6), (2, 19104, 1, 3, 40),
    (19104, 19105, 1, 3, 1), (19104, 19106, 1, 3, 2), (2, 19107, 1, 3, 41), (19107, 19108, 1, 3, 1),
    (19107, 19109, 1, 3, 2), (19107, 19110, 1, 3, 3), (19107, 19111, 1, 3, 4), (2, 19112, 1, 3, 42),
    (19112, 19113, 1, 3, 1), (19112, 19114, 1, 3, 2), (19112, 19115, 1, 3, 3), (19112, 19116, 1, 3, 4),
    (2, 19117, 1, 3, 43), (19117, 19118, 1, 3, 1), (19117, 19119, 1, 3, 2), (19117, 19120, 1, 3, 3),
    (19117, 19121, 1, 3, 4), (19117, 19122, 1, 3, 5), (19117, 19123, 1, 3, 6), (2, 19124, 1, 3, 44),
    (19124, 19125, 1, 3, 1), (2, 19126, 1, 3, 45), (19126, 19127, 1, 3, 1), (19126, 19128, 1, 3, 2);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19001, 19002, 1, 0, 'LongText'), (19002, 19002, 1, 3, 'LongText'), (19003, 19003, 1, 0, 'LongText'),
    (19004, 19003, 1, 3, 'LongText'), (19005, 19005, 1, 0, 'LongText'), (19006, 19005, 1, 3, 'LongText'),
    (19007, 19006, 1, 0, 'LongText'), (19008, 19006, 1, 3, 'LongText'), (19009, 19007, 1, 0, 'LongText'),
    (19010, 19007, 1, 3, 'LongText'), (19011, 19008, 1, 0, 'LongText'), (19012, 19008, 1, 3, 'LongText'),
    (19013, 19009, 1, 0, 'LongText'), (19014, 19009, 1, 3, 'LongText'), (19015, 19010, 1, 0, 'LongText'),
    (19016, 19010, 1, 3, 'LongText'), (19017, 19012, 1, 0, 'LongText'), (19018, 19012, 1, 3, 'LongText'),
    (19019, 19013, 1, 0, 'LongText'), (19020, 19013, 1, 3, 'LongText'), (19021, 19015, 1, 0, 'LongText'),
    (19022, 19015, 1, 3, 'LongText'), (19023, 19016, 1, 0, 'LongText'), (19024, 19016, 1, 3, 'LongText'),
    (19025, 19018, 1, 0, 'LongText'), (19026, 19018, 1, 3, 'LongText'), (19027, 19019, 1, 0, 'LongText'),
    (19028, 19019, 1, 3, 'LongText'), (19029, 19020, 1, 0, 'LongText'), (19030, 19020, 1, 3, 'LongText'),
    (19031, 19021, 1, 0, 'LongText'), (19032, 19021, 1, 3, 'LongText'), (19033, 19022, 1, 0, 'LongText'),
    (19034, 19022, 1, 3, 'LongText'), (19035, 19024, 1, 0, 'LongText'), (19036, 19024, 1, 3, 'LongText'),
    (19037, 19025, 1, 0, 'LongText'), (19038, 19025, 1, 3, 'LongText'), (19039, 19027, 1, 0, 'LongText'),
    (19040, 19027, 1, 3, 'LongText'), (19041, 19028, 1, 0, 'LongText'), (19042, 19028, 1, 3, 'LongText'),
    (19043, 19029, 1, 0, 'LongText'), (19044, 19029, 1, 3, 'LongText'), (19045, 19030, 1, 0, 'LongText'),
    (19046, 19030, 1, 3, 'LongText'), (19047, 19031, 1, 0, 'LongText'), (19048, 19031, 1, 3, 'LongText'),
    (19049, 19032, 1, 0, 'LongText'), (19050, 19032, 1, 3, 'LongText'), (19051, 19034, 1, 0, 'LongText'),
    (19052, 19034, 1, 3, 'LongText'), (19053, 19035, 1, 0, 'LongText'), (19054, 19035, 1, 3, 'LongText'),
    (19055, 19037, 1, 0, 'LongText'), (19056, 19037, 1, 3, 'LongText'), (19057, 19038, 1, 0, 'LongText'),
    (19058, 19038, 1, 3, 'LongText'), (19059, 19040, 1, 0, 'LongText'), (19060, 19040, 1, 3, 'LongText'),
    (19061, 19041, 1, 0, 'LongText'), (19062, 19041, 1, 3, 'LongText'), (19063, 19042, 1, 0, 'LongText'),
    (19064, 19042, 1, 3, 'LongText'), (19065, 19043, 1, 0, 'LongText'), (19066, 19043, 1, 3, 'LongText'),
    (19067, 19044, 1, 0, 'LongText'), (19068, 19044, 1, 3, 'LongText'), (19069, 19046, 1, 0, 'LongText'),
    (19070, 19046, 1, 3, 'LongText'), (19071, 19047, 1, 0, 'LongText'), (19072, 19047, 1, 3, 'LongText'),
    (19073, 19049, 1, 0, 'LongText'), (19074, 19049, 1, 3, 'LongText'), (19075, 19050, 1, 0, 'LongText'),
    (19076, 19050, 1, 3, 'LongText'), (19077, 19051, 1, 0, 'LongText'), (19078, 19051, 1, 3, 'LongText'),
    (19079, 19052, 1, 0, 'LongText'), (19080, 19052, 1, 3, 'LongText'), (19081, 19053, 1, 0, 'LongText'),
    (19082, 19053, 1, 3, 'LongText'), (19083, 19054, 1, 0, 'LongText'), (19084, 19054, 1, 3, 'LongText'),
    (19085, 19055, 1, 0, 'LongText'), (19086, 19055, 1, 3, 'LongText'), (19087, 19056, 1, 0, 'LongText'),
    (19088, 19056, 1, 3, 'LongText'), (19089, 19058, 1, 0, 'LongText'), (19090, 19058, 1, 3, 'LongText'),
    (19091, 19059, 1, 0, 'LongText'), (19092, 19059, 1, 3, 'LongText'), (19093, 19060, 1, 0, 'LongText'),
    (19094, 19060, 1, 3, 'LongText'), (19095, 19062, 1, 0, 'LongText'), (19096, 19062, 1, 3, 'LongText'),
    (19097, 19063, 1, 0, 'LongText'), (19098, 19063, 1, 3, 'LongText'), (19099, 19064, 1, 0, 'LongText'),
    (19100, 19064, 1, 3, 'LongText'), (19101, 19065, 1, 0, 'LongText'), (19102, 19065, 1, 3, 'LongText'),
    (19103, 19066, 1, 0, 'LongText'), (19104, 19066, 1, 3, 'LongText'), (19105, 19067, 1, 0, 'LongText'),
    (19106, 19067, 1, 3, 'LongText'), (19107, 19069, 1, 0, 'LongText'), (19108, 19069, 1, 3, 'LongText'),
    (19109, 19070, 1, 0, 'LongText'), (19110, 19070, 1, 3, 'LongText'), (19111, 19072, 1, 0, 'LongText'),
    (19112, 19072, 1, 3, 'LongText'), (19113, 19073, 1, 0, 'LongText'), (19114, 19073, 1, 3, 'LongText'),
    (19115, 19074, 1, 0, 'LongText'), (19116, 19074, 1, 3, 'LongText'), (19117, 19075, 1, 0, 'LongText'),
    (19118, 19075, 1, 3, 'LongText'), (19119, 19077, 1, 0, 'LongText'), (19120, 19077, 1, 3, 'LongText'),
    (19121, 19078, 1, 0, 'LongText'), (19122, 19078, 1, 3, 'LongText'), (19123, 19079, 1, 0, 'LongText'),
    (19124, 19079, 1, 3, 'LongText'), (19125, 19080, 1, 0, 'LongText'), (19126, 19080, 1, 3, 'LongText'),
    (19127, 19082, 1, 0, 'LongText'), (19128, 19082, 1, 3, 'LongText'), (19129, 19083, 1, 0, 'LongText'),
    (19130, 19083, 1, 3, 'LongText'), (19131, 19085, 1, 0, 'LongText'), (19132, 19085, 1, 3, 'LongText'),
    (19133, 19086, 1, 0, 'LongText'), (19134, 19086, 1, 3, 'LongText'), (19135, 19087, 1, 0, 'LongText'),
    (19136, 19087, 1, 3, 'LongText'), (19137, 19088, 1, 0, 'LongText'), (19138, 19088, 1, 3, 'LongText'),
    (19139, 19089, 1, 0, 'LongText'), (19140, 19089, 1, 3, 'LongText'), (19141, 19090, 1, 0, 'LongText'),
    (19142, 19090, 1, 3, 'LongText'), (19143, 19091, 1, 0, 'LongText'), (19144, 19091, 1, 3, 'LongText'),
    (19145, 19092, 1, 0, 'LongText'), (19146, 19092, 1, 3, 'LongText'), (19147, 19094, 1, 0, 'LongText'),
    (19148, 19094, 1, 3, 'LongText'), (19149, 19095, 1, 0, 'LongText'), (19150, 19095, 1, 3, 'LongText'),
    (19151, 19096, 1, 0, 'LongText'), (19152, 19096, 1, 3, 'LongText'), (19153, 19098, 1, 0, 'LongText'),
    (19154, 19098, 1, 3, 'LongText'), (19155, 19099, 1, 0, 'LongText'), (19156, 19099, 1, 3, 'LongText'),
    (19157, 19100, 1, 0, 'LongText'), (19158, 19100, 1, 3, 'LongText'), (19159, 19101, 1, 0, 'LongText'),
    (19160, 19101, 1, 3, 'LongText'), (19161, 19102, 1, 0, 'LongText'), (19162, 19102, 1, 3, 'LongText'),
    (19163, 19103, 1, 0, 'LongText'), (19164, 19103, 1, 3, 'LongText'), (19165, 19105, 1, 0, 'LongText'),
    (19166, 19105, 1, 3, 'LongText'), (19167, 19106, 1, 0, 'LongText'), (19168, 19106, 1, 3, 'LongText'),
    (19169, 19108, 1, 0, 'LongText'), (19170, 19108, 1, 3, 'LongText'), (19171, 19109, 1, 0, 'LongText'),
    (19172, 19109, 1, 3, 'LongText'), (19173, 19110, 1, 0, 'LongText'), (19174, 19110, 1, 3, 'LongText'),
    (19175, 19111, 1, 0, 'LongText'), (19176, 19111, 1, 3, 'LongText'), (19177, 19113, 1, 0, 'LongText'),
    (19178, 19113, 1, 3, 'LongText'), (19179, 19114, 1, 0, 'LongText'), (19180, 19114, 1, 3, 'LongText'),
    (19181, 19115, 1, 0, 'LongText'), (19182, 19115, 1, 3, 'LongText'), (19183, 19116, 1, 0, 'LongText'),
    (19184, 19116, 1, 3, 'LongText'), (19185, 19118, 1, 0, 'LongText'), (19186, 19118, 1, 3, 'LongText'),
    (19187, 19119, 1, 0, 'LongText'), (19188, 19119, 1, 3, 'LongText'), (19189, 19120, 1, 0, 'LongText'),
    (19190, 19120, 1, 3, 'LongText'), (19191, 19121, 1, 0, 'LongText'), (19192, 19121, 1, 3, 'LongText'),
    (19193, 19122, 1, 0, 'LongText'), (19194, 19122, 1, 3, 'LongText'), (19195, 19123, 1, 0, 'LongText'),
    (19196, 19123, 1, 3, 'LongText'), (19197, 19125, 1, 0, 'LongText'), (19198, 19125, 1, 3, 'LongText'),
    (19199, 19127, 1, 0, 'LongText'), (19200, 19127, 1, 3, 'LongText'), (19201, 19128, 1, 0, 'LongText'),
    (19202, 19128, 1, 3, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (19001, 'Newsletter-Anmeldung'), (19002, 'Newsletter registration'), (19003, 'Renmenex Newsletter'),
    (19004, 'Renmenex newsletter'), (19005, 'Anmeldung zum Newsletter'), (19006, 'Subscribe to our newsletter'),
    (19007, 'Bitte melden Sie sich mit Ihren Angaben an.'), (19008, 'Please register with your details.'),
    (19009, 'Felder mit * sind Pflichtfelder.'), (19010, 'Fields marked * are required.'),
    (19011, 'Bitte prüfen Sie Ihre Eingaben:'), (19012, 'Please check your entries:'), (19013, 'Pflichtfeld'),
    (19014, 'Required field'), (19015, 'Anmelden'), (19016, 'Subscribe'), (19017, 'Themen'), (19018, 'Topics'),
    (19019, 'Bitte wählen Sie mindestens ein Thema.'), (19020, 'Please choose at least one topic.'),
    (19021, 'Vielen Dank'), (19022, 'Thank you'), (19023, 'Vielen Dank für Ihre Anmeldung.'),
    (19024, 'Thank you for registering.'), (19025, 'ist nicht korrekt'), (19026, 'is not correct'),
    (19027, 'newsletter@example.com'), (19028, 'newsletter@example.com'), (19029, 'Renmenex Newsletter'),
    (19030, 'Renmenex newsletter'), (19031, 'Ihre Newsletter-Anmeldung'), (19032, 'Your newsletter registration'),
    (19033, '[Particulars], vielen Dank für Ihre Anmeldung zum Newsletter.'),
    (19034, '[Particulars], thank you for subscribing to our newsletter.'), (19035, 'Newsletter-Anmeldung'),
    (19036, 'Newsletter registration'), (19037, 'Renmenex Newsletter'), (19038, 'Renmenex newsletter'),
    (19039, 'Anmeldung zum Newsletter'), (19040, 'Subscribe to our newsletter'),
    (19041, 'Bitte melden Sie sich an; Sie erhalten einen Bestätigungslink per E-Mail.'),
    (19042, 'Please register; you will receive a confirmation link by e-mail.'),
    (19043, 'Felder mit * sind Pflichtfelder.'), (19044, 'Fields marked * are required.'),
    (19045, 'Bitte prüfen Sie Ihre Eingaben:'), (19046, 'Please check your entries:'), (19047, 'Pflichtfeld'),
    (19048, 'Required field'), (19049, 'Anmelden'), (19050, 'Subscribe'), (19051, 'Themen'), (19052, 'Topics'),
    (19053, 'Bitte wählen Sie mindestens ein Thema.'), (19054, 'Please choose at least one topic.'),
    (19055, 'Vielen Dank'), (19056, 'Thank you'),
    (19057, 'Vielen Dank. Bitte bestätigen Sie Ihre Anmeldung über den Link in unserer E-Mail.'),
    (19058, 'Thank you. Please confirm your registration through the link in our e-mail.'),
    (19059, 'ist nicht korrekt'), (19060, 'is not correct'), (19061, 'newsletter@example.com'),
    (19062, 'newsletter@example.com'), (19063, 'Renmenex Newsletter'), (19064, 'Renmenex newsletter'),
    (19065, 'Bitte bestätigen Sie Ihre Anmeldung'), (19066, 'Please confirm your registration'),
    (19067, '[Particulars], bitte bestätigen Sie Ihre Anmeldung: [DoubleOptInURL]'),
    (19068, '[Particulars], please confirm your registration: [DoubleOptInURL]'), (19069, 'Ihr Profil'),
    (19070, 'Your profile'), (19071, 'Renmenex Newsletter'), (19072, 'Renmenex newsletter'),
    (19073, 'Angemeldet als'), (19074, 'Signed in as'), (19075, 'Ihr Profil'), (19076, 'Your profile'),
    (19077, 'Adresse'), (19078, 'Address'), (19079, '1'), (19080, '1'), (19081, 'Themen'), (19082, 'Topics'),
    (19083, '1'), (19084, '1'), (19085, 'Abmelden'), (19086, 'Unsubscribe'), (19087, '1'), (19088, '1'),
    (19089, 'Ihre Adresse'), (19090, 'Your address'), (19091, 'Hier ändern Sie Ihre Angaben.'),
    (19092, 'Change your details here.'), (19093, 'Felder mit * sind Pflichtfelder.'),
    (19094, 'Fields marked * are required.'), (19095, 'Speichern'), (19096, 'Save'), (19097, 'Abbrechen'),
    (19098, 'Cancel'), (19099, 'Ihre Angaben sind gespeichert.'), (19100, 'Your details have been saved.'),
    (19101, 'Bitte prüfen Sie Ihre Eingaben:'), (19102, 'Please check your entries:'), (19103, 'Pflichtfeld'),
    (19104, 'Required field'), (19105, 'Die E-Mail-Adresse ist nicht korrekt.'),
    (19106, 'The e-mail address is not correct.'), (19107, 'Abmelden'), (19108, 'Unsubscribe'),
    (19109, 'Hier melden Sie sich ab.'), (19110, 'Unsubscribe here.'), (19111, 'Einzelne Themen abbestellen:'),
    (19112, 'Unsubscribe from single topics:'), (19113, 'Vom Newsletter abmelden:'),
    (19114, 'Unsubscribe from the newsletter:'), (19115, 'Themen'), (19116, 'Topics'), (19117, 'Abmelden'),
    (19118, 'Unsubscribe'), (19119, 'Abmeldung'), (19120, 'Unsubscription'),
    (19121, 'Möchten Sie sich wirklich abmelden?'), (19122, 'Do you really want to unsubscribe?'),
    (19123, 'Ja, abmelden'), (19124, 'Yes, unsubscribe'), (19125, 'Nein'), (19126, 'No'), (19127, 'Ihr Profil'),
    (19128, 'Your profile'), (19129, 'Renmenex Newsletter'), (19130, 'Renmenex newsletter'),
    (19131, 'Angemeldet als'), (19132, 'Signed in as'), (19133, 'Ihr Profil'), (19134, 'Your profile'),
    (19135, 'Adresse'), (19136, 'Address'), (19137, '1'), (19138, '1'), (19139, 'Themen'), (19140, 'Topics'),
    (19141, '1'), (19142, '1'), (19143, 'Abmelden'), (19144, 'Unsubscribe'), (19145, '1'), (19146, '1'),
    (19147, 'Ihre Adresse'), (19148, 'Your address'), (19149, 'Hier ändern Sie Ihre Angaben.'),
    (19150, 'Change your details here.'), (19151, 'Felder mit * sind Pflichtfelder.'),
    (19152, 'Fields marked * are required.'), (19153, 'Speichern'), (19154, 'Save'), (19155, 'Abbrechen'),
    (19156, 'Cancel'), (19157, 'Ihre Angaben sind gespeichert.'), (19158, 'Your details have been saved.'),
    (19159, 'Bitte prüfen Sie Ihre Eingaben:'), (19160, 'Please check your entries:'), (19161, 'Pflichtfeld'),
    (19162, 'Required field'), (19163, 'Die E-Mail-Adresse ist nicht korrekt.'),
    (19164, 'The e-mail address is not correct.'), (19165, 'Abmelden'), (19166, 'Unsubscribe'),
    (19167, 'Hier melden Sie sich ab.'), (19168, 'Unsubscribe here.'), (19169, 'Einzelne Themen abbestellen:'),
    (19170, 'Unsubscribe from single topics:'), (19171, 'Vom Newsletter abmelden:'),
    (19172, 'Unsubscribe from the newsletter:'), (19173, 'Themen'), (19174, 'Topics'), (19175, 'Abmelden'),
    (19176, 'Unsubscribe'), (19177, 'Abmeldung'), (19178, 'Unsubscription'),
    (19179, 'Möchten Sie sich wirklich abmelden?'), (19180, 'Do you really want to unsubscribe?'),
    (19181, 'Ja, abmelden'), (19182, 'Yes, unsubscribe'), (19183, 'Nein'), (19184, 'No'),
    (19185, 'Anmeldung bestätigen'), (19186, 'Confirm your registration'),
    (19187, '[Particulars], bitte bestätigen Sie Ihre Anmeldung.'),
    (19188, '[Particulars], please confirm your registration.'), (19189, 'Aktivieren'), (19190, 'Activate'),
    (19191, 'Sie möchten sich nicht anmelden?'), (19192, 'You do not want to register?'), (19193, 'Löschen'),
    (19194, 'Delete'), (19195, 'Renmenex Newsletter'), (19196, 'Renmenex newsletter'),
    (19197, 'Ihre Anmeldung ist bestätigt.'), (19198, 'Your registration is confirmed.'),
    (19199, 'Sie sind angemeldet.'), (19200, 'You are registered.'), (19201, 'Ihre Anmeldung ist gelöscht.'),
    (19202, 'Your registration has been deleted.');
-- 019: the labels of the error page (user_error, nl_Password_C_), the thanks page nltnk.aspx (user_thanks_A_1),
-- the one-click unsubscription (nl_discharge_H_1: Activate, UnsubscribeOpt 1 the whole newsletter; its mail
-- nl_notification_D_1), the profile's topics (nl_categories_B_1), the profile link and password reminder
-- (nl_ProfilLink_B_1, nl_PasswordForgotten_B_1) and their mails (nl_notification_B_1, _C_1), the front-end login
-- (LoginContainerPublic), the forward of a newsletter (nl_forward_A_1, _B_1, its mail nl_forward_mail_A_1, the copy's
-- texts nl_forward_mail_B_1, fm.aspx's and cp.aspx's user_forward_mail_A/_B), the customer advisor's internal
-- registration and pending contacts (customeradvisor_k_1, _k_2), ua.aspx's address (user_address_A, _B), the course
-- booking (course_registration_A/_B/_C, course_properties_B, its mail course_mail_A, cn.aspx's course_next_A), login.aspx
-- (web_login_b_1, its "send login data" panel web_login_c_1 and mail web_login_mail_1), the profile's password form
-- (nl_password_A_1 to _D_1: its messages in nl_password_C_1, as the form spells it; the error page reads nl_Password_C_1),
-- cs.aspx's title, links and parts (course_common_A/_B, course_address_A/_B, course_absence_A/_B, course_list_A/_B; visible 1
-- shows a part), uu.aspx's and uc.aspx's buttons (user_discharge_B/_C, user_categories_A/_B); each row a container under
-- the web, a field and its text in German and English, made into OBJ, OBJ_RELATIONS, OBJ_PROP_VALUE and LONGTEXT as above.
CREATE TEMP TABLE lbl19 (c INT, cname TEXT, f INT, fname TEXT, de TEXT, en TEXT);
INSERT INTO lbl19 VALUES
    (19601, 'user_error', 19602, 'TitleLabel', 'Fehler', 'Error'),
    (19601, 'user_error', 19603, 'IntroLabel', 'Die Seite kann nicht angezeigt werden.', 'The page cannot be shown.'),
    (19601, 'user_error', 19604, 'TextLabel', 'Der Link ist ungültig oder abgelaufen.', 'The link is not valid or has expired.'),
    (19601, 'user_error', 19605, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19606, 'nl_Password_C_1', 19607, 'ContactHashWrong', 'Der Link zu Ihrem Profil ist nicht mehr gültig.', 'The link to your profile is no longer valid.'),
    (19480, 'nl_password_A_1', 19481, 'TitleLabel', 'Passwort ändern', 'Change password'),
    (19480, 'nl_password_A_1', 19482, 'IntroLabel', 'Hier ändern Sie Ihr Passwort.', 'Change your password here.'),
    (19483, 'nl_password_B_1', 19484, 'SaveButton', 'Speichern', 'Save'),
    (19483, 'nl_password_B_1', 19485, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19483, 'nl_password_B_1', 19486, 'AdviceHeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19483, 'nl_password_B_1', 19487, 'AdviceToolTipLabel', 'Pflichtfeld', 'Required'),
    (19483, 'nl_password_B_1', 19488, 'ActivateCaptcha', '0', '0'),
    (19483, 'nl_password_B_1', 19489, 'AdvicePasswordOldLabel', 'Bitte geben Sie Ihr bisheriges Passwort ein.', 'Please enter your current password.'),
    (19483, 'nl_password_B_1', 19490, 'AdvicePasswordNewLabel', 'Bitte geben Sie ein neues Passwort ein.', 'Please enter a new password.'),
    (19483, 'nl_password_B_1', 19491, 'AdvicePasswordControlLabel', 'Bitte bestätigen Sie das neue Passwort.', 'Please confirm the new password.'),
    (19483, 'nl_password_B_1', 19492, 'AdviceCaptchaLabel', 'Bitte geben Sie den Code ein.', 'Please enter the code.'),
    (19493, 'nl_password_C_1', 19494, 'PasswordOldWrong', 'Das bisherige Passwort ist falsch.', 'The current password is wrong.'),
    (19493, 'nl_password_C_1', 19495, 'PasswordInvalid', 'Das neue Passwort muss 6 bis 50 Zeichen lang sein.', 'The new password must be 6 to 50 characters long.'),
    (19493, 'nl_password_C_1', 19496, 'PasswordUnlike', 'Die beiden Passwörter stimmen nicht überein.', 'The two passwords do not match.'),
    (19493, 'nl_password_C_1', 19497, 'PasswordSave', 'Ihr Passwort ist gespeichert.', 'Your password has been saved.'),
    (19498, 'nl_password_D_1', 19499, 'IntroLabel', 'Legen Sie Ihr neues Passwort fest.', 'Set your new password.'),
    (19608, 'user_thanks_A_1', 19609, 'TitleLabel', 'Vielen Dank', 'Thank you'),
    (19608, 'user_thanks_A_1', 19610, 'IntroLabel', 'Sie sind vom Newsletter abgemeldet.', 'You have been unsubscribed from the newsletter.'),
    (19608, 'user_thanks_A_1', 19611, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19612, 'nl_discharge_H_1', 19613, 'Activate', '1', '1'),
    (19612, 'nl_discharge_H_1', 19614, 'UnsubscribeOpt', '1', '1'),
    (19612, 'nl_discharge_H_1', 19615, 'introduction', 'Sie sind abgemeldet.', 'You have been unsubscribed.'),
    (19612, 'nl_discharge_H_1', 19616, 'text', 'Sie erhalten keinen Newsletter mehr.', 'You will receive no more newsletters.'),
    (19612, 'nl_discharge_H_1', 19617, 'ErrorLabel', 'Die Abmeldung ist fehlgeschlagen.', 'The unsubscription failed.'),
    (19612, 'nl_discharge_H_1', 19618, 'FurtherLinkType', '1', '1'),
    (19619, 'nl_categories_B_1', 19620, 'TextLabel', 'Ihre Themen', 'Your topics'),
    (19619, 'nl_categories_B_1', 19621, 'SaveButton', 'Speichern', 'Save'),
    (19619, 'nl_categories_B_1', 19622, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19619, 'nl_categories_B_1', 19623, 'InformationCheckInLabel', 'Angemeldet:', 'Subscribed:'),
    (19619, 'nl_categories_B_1', 19624, 'InformationCheckOutLabel', 'Abgemeldet:', 'Unsubscribed:'),
    (19625, 'nl_ProfilLink_B_1', 19626, 'InputEmail', 'E-Mail', 'E-mail'),
    (19625, 'nl_ProfilLink_B_1', 19627, 'SaveButton', 'Senden', 'Send'),
    (19625, 'nl_ProfilLink_B_1', 19628, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19625, 'nl_ProfilLink_B_1', 19629, 'InformationEmailExistent', 'Wir haben Ihnen den Link zu Ihrem Profil gesandt.', 'We have sent you the link to your profile.'),
    (19625, 'nl_ProfilLink_B_1', 19630, 'TextFieldInput', 'Diese E-Mail-Adresse ist nicht angemeldet.', 'This e-mail address is not registered.'),
    (19625, 'nl_ProfilLink_B_1', 19631, 'ActivateCaptcha', '0', '0'),
    (19632, 'nl_notification_B_1', 19633, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19632, 'nl_notification_B_1', 19634, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19632, 'nl_notification_B_1', 19635, 'Subject', 'Ihr Profil-Link', 'Your profile link'),
    (19632, 'nl_notification_B_1', 19636, 'Text', '[Particulars], Ihr Profil: [NLProfilURL]', '[Particulars], your profile: [NLProfilURL]'),
    (19637, 'nl_PasswordForgotten_B_1', 19638, 'InputEmail', 'E-Mail', 'E-mail'),
    (19637, 'nl_PasswordForgotten_B_1', 19639, 'SaveButton', 'Senden', 'Send'),
    (19637, 'nl_PasswordForgotten_B_1', 19640, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19637, 'nl_PasswordForgotten_B_1', 19641, 'InformationEmailExistent', 'Falls die Adresse angemeldet ist, erhalten Sie eine E-Mail.', 'If the address is registered, you will receive an e-mail.'),
    (19637, 'nl_PasswordForgotten_B_1', 19642, 'ActivateCaptcha', '0', '0'),
    (19643, 'nl_notification_C_1', 19644, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19643, 'nl_notification_C_1', 19645, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19643, 'nl_notification_C_1', 19646, 'Subject', 'Ihr Passwort', 'Your password'),
    (19643, 'nl_notification_C_1', 19647, 'Text', '[Particulars], Ihr Passwort: [Password]', '[Particulars], your password: [Password]'),
    (19648, 'LoginContainerPublic', 19649, 'headlineRightColumn', 'Anmelden', 'Login'),
    (19648, 'LoginContainerPublic', 19650, 'username', 'Benutzername', 'User name'),
    (19648, 'LoginContainerPublic', 19651, 'password', 'Passwort', 'Password'),
    (19648, 'LoginContainerPublic', 19652, 'LoginFailed', 'Die Anmeldung ist fehlgeschlagen.', 'The login failed.'),
    (19648, 'LoginContainerPublic', 19653, 'button', 'Anmelden', 'Login'),
    (19648, 'LoginContainerPublic', 19654, 'UsernameRequired', 'Bitte geben Sie den Benutzernamen ein.', 'Please enter the user name.'),
    (19648, 'LoginContainerPublic', 19655, 'PasswordRequired', 'Bitte geben Sie das Passwort ein.', 'Please enter the password.'),
    (19709, 'nl_forward_A_1', 19710, 'TitleLabel', 'Weiterempfehlen', 'Forward'),
    (19709, 'nl_forward_A_1', 19711, 'TextLabel', 'Empfehlen Sie unseren Newsletter weiter.', 'Recommend our newsletter.'),
    (19712, 'nl_forward_B_1', 19713, 'RecipientLabel', 'E-Mail des Empfängers', 'Recipients e-mail'),
    (19712, 'nl_forward_B_1', 19714, 'SubjectLabel', 'Betreff', 'Subject'),
    (19712, 'nl_forward_B_1', 19715, 'CommentLabel', 'Kommentar', 'Comment'),
    (19712, 'nl_forward_B_1', 19716, 'SendButton', 'Senden', 'Send'),
    (19712, 'nl_forward_B_1', 19717, 'InformationSentLabel', 'Der Newsletter ist weitergeleitet.', 'The newsletter has been forwarded.'),
    (19712, 'nl_forward_B_1', 19718, 'AdviceHeaderLabel', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19712, 'nl_forward_B_1', 19719, 'SubjectTextBox', 'Ein Newsletter für Sie', 'A newsletter for you'),
    (19720, 'nl_forward_mail_A_1', 19721, 'SenderLabel', 'newsletter@example.com', 'newsletter@example.com'),
    (19720, 'nl_forward_mail_A_1', 19722, 'AliasLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19720, 'nl_forward_mail_A_1', 19723, 'BodyLabel', 'Der Newsletter: [ForwardURL]', 'The newsletter: [ForwardURL]'),
    (19724, 'nl_forward_mail_B_1', 19725, 'SubscribeIntro', 'Dieser Newsletter wurde Ihnen empfohlen.', 'This newsletter was recommended to you.'),
    (19724, 'nl_forward_mail_B_1', 19726, 'SubscribeURL', 'nlreg.aspx?fi=1', 'nlreg.aspx?fi=1'),
    (19724, 'nl_forward_mail_B_1', 19727, 'SubscribeLabel', 'Anmelden', 'Subscribe'),
    (19724, 'nl_forward_mail_B_1', 19728, 'AttachementLabel', 'Newsletter', 'Newsletter'),
    (19724, 'nl_forward_mail_B_1', 19729, 'EncodingLabel', 'utf-8', 'utf-8'),
    (19724, 'nl_forward_mail_B_1', 19730, 'SendAttachement', '0', '0'),
    (19731, 'user_forward_mail_B', 19732, 'SubscribeIntro', 'Dieser Newsletter wurde Ihnen empfohlen.', 'This newsletter was recommended to you.'),
    (19731, 'user_forward_mail_B', 19733, 'SubscribeURL', 'nlreg.aspx?fi=1', 'nlreg.aspx?fi=1'),
    (19731, 'user_forward_mail_B', 19734, 'SubscribeLabel', 'Anmelden', 'Subscribe'),
    (19731, 'user_forward_mail_B', 19735, 'AttachementLabel', 'Newsletter', 'Newsletter'),
    (19736, 'user_forward_mail_A', 19737, 'SenderLabel', 'newsletter@example.com', 'newsletter@example.com'),
    (19736, 'user_forward_mail_A', 19738, 'AliasLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19736, 'user_forward_mail_A', 19739, 'FooterLabel', 'Der Newsletter: [ForwardURL]', 'The newsletter: [ForwardURL]'),
    (19770, 'customeradvisor_k_1', 19771, 'advisor_formtitle', 'Anmeldung durch den Kundenberater', 'Registration by the customer advisor'),
    (19770, 'customeradvisor_k_1', 19772, 'advisor_iprestrictedalternativetext', 'Diese Seite ist nur im internen Netz erreichbar.', 'This page is open to the internal network only.'),
    (19770, 'customeradvisor_k_1', 19773, 'advisor_pendingcontacttitle', 'Offene Anmeldungen', 'Pending registrations'),
    (19770, 'customeradvisor_k_1', 19774, 'advisor_noPendingContacts', 'Es gibt keine offenen Anmeldungen.', 'There are no pending registrations.'),
    (19770, 'customeradvisor_k_1', 19775, 'advisor_pendingcontactfirstnamelabel', 'Vorname', 'First name'),
    (19770, 'customeradvisor_k_1', 19776, 'advisor_pendingcontactsurnamelabel', 'Name', 'Surname'),
    (19770, 'customeradvisor_k_1', 19777, 'advisor_pendingcontactemaillabel', 'E-Mail', 'E-mail'),
    (19770, 'customeradvisor_k_1', 19778, 'advisor_checkbuttonlabel', 'Suchen', 'Search'),
    (19770, 'customeradvisor_k_1', 19779, 'advisor_savebuttonlabel', 'Speichern', 'Save'),
    (19780, 'customeradvisor_k_2', 19781, 'advisor_formtitle', 'Anmeldung durch den Kundenberater', 'Registration by the customer advisor'),
    (19780, 'customeradvisor_k_2', 19782, 'advisor_iprestrictedalternativetext', 'Diese Seite ist nur im internen Netz erreichbar.', 'This page is open to the internal network only.'),
    (19780, 'customeradvisor_k_2', 19783, 'advisor_pendingcontacttitle', 'Offene Anmeldungen', 'Pending registrations'),
    (19780, 'customeradvisor_k_2', 19784, 'advisor_noPendingContacts', 'Es gibt keine offenen Anmeldungen.', 'There are no pending registrations.'),
    (19780, 'customeradvisor_k_2', 19785, 'advisor_pendingcontactfirstnamelabel', 'Vorname', 'First name'),
    (19780, 'customeradvisor_k_2', 19786, 'advisor_pendingcontactsurnamelabel', 'Name', 'Surname'),
    (19780, 'customeradvisor_k_2', 19787, 'advisor_pendingcontactemaillabel', 'E-Mail', 'E-mail'),
    (19780, 'customeradvisor_k_2', 19788, 'advisor_checkbuttonlabel', 'Suchen', 'Search'),
    (19780, 'customeradvisor_k_2', 19789, 'advisor_savebuttonlabel', 'Speichern', 'Save'),
    (19790, 'nl_notification_D_1', 19791, 'active', '1', '1'),
    (19790, 'nl_notification_D_1', 19792, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19790, 'nl_notification_D_1', 19793, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19790, 'nl_notification_D_1', 19794, 'Subject', 'Ihre Abmeldung', 'Your unsubscription'),
    (19790, 'nl_notification_D_1', 19795, 'Text', '[Particulars], Sie sind vom Newsletter abgemeldet.', '[Particulars], you have been unsubscribed from the newsletter.'),
    (19800, 'user_address_A', 19801, 'TitleLabel', 'Ihre Adresse', 'Your address'),
    (19800, 'user_address_A', 19802, 'IntroLabel', 'Hier ändern Sie Ihre Angaben.', 'Change your details here.'),
    (19803, 'user_address_B', 19804, 'MessageLabel', 'Ihre Angaben sind gespeichert.', 'Your details have been saved.'),
    (19803, 'user_address_B', 19805, 'HeaderLabel', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19803, 'user_address_B', 19806, 'SaveButton', 'Speichern', 'Save'),
    (19803, 'user_address_B', 19807, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19540, 'user_discharge_B', 19541, 'CategoriesInfoLabel', 'Sie möchten nur einzelne Themen abbestellen?', 'You only want to unsubscribe from some topics?'),
    (19540, 'user_discharge_B', 19542, 'NewsletterInfoLabel', 'Sie möchten keinen Newsletter mehr erhalten?', 'You no longer want to receive the newsletter?'),
    (19540, 'user_discharge_B', 19543, 'CategoriesButton', 'Themen ändern', 'Change topics'),
    (19540, 'user_discharge_B', 19544, 'NewsletterButton', 'Newsletter abbestellen', 'Unsubscribe'),
    (19545, 'user_discharge_C', 19546, 'visible', '1', '1'),
    (19545, 'user_discharge_C', 19547, 'DischargeTitleLabel', 'Abmelden', 'Unsubscribe'),
    (19545, 'user_discharge_C', 19548, 'DischargeQuestionLabel', 'Möchten Sie sich wirklich abmelden?', 'Do you really want to unsubscribe?'),
    (19545, 'user_discharge_C', 19549, 'DischargeOKButton', 'Abmelden', 'Unsubscribe'),
    (19545, 'user_discharge_C', 19550, 'DischargeNOKButton', 'Abbrechen', 'Cancel'),
    (19545, 'user_discharge_C', 19551, 'ThanksURL', 'nltnk.aspx?fi=1', 'nltnk.aspx?fi=1'),
    (19552, 'user_categories_A', 19553, 'visible', '1', '1'),
    (19554, 'user_categories_B', 19555, 'MessageLabel', 'Ihre Themen sind gespeichert.', 'Your topics have been saved.'),
    (19554, 'user_categories_B', 19556, 'SaveButton', 'Speichern', 'Save'),
    (19810, 'course_registration_A', 19811, 'TitleLabel', 'Kursanmeldung', 'Course registration'),
    (19810, 'course_registration_A', 19812, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19813, 'course_registration_B', 19814, 'IntroLabel', 'Melden Sie sich zum Kurs an.', 'Register for the course.'),
    (19813, 'course_registration_B', 19815, 'TextLabel', 'Die Lektionen kommen per E-Mail.', 'The lessons come by e-mail.'),
    (19813, 'course_registration_B', 19816, 'HeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19813, 'course_registration_B', 19817, 'SaveButton', 'Anmelden', 'Register'),
    (19818, 'course_registration_C', 19819, 'IntroLabel', 'Vielen Dank für Ihre Anmeldung zum Kurs.', 'Thank you for registering for the course.'),
    (19820, 'course_properties_B', 19821, 'IntroLabel', 'Wann möchten Sie die Lektionen erhalten?', 'When would you like to receive the lessons?'),
    (19820, 'course_properties_B', 19822, 'IntervalLabel', 'Abstand', 'Interval'),
    (19820, 'course_properties_B', 19823, 'HourLabel', 'Uhrzeit', 'Time'),
    (19824, 'course_mail_A', 19825, 'Sender', 'kurs@example.com', 'kurs@example.com'),
    (19824, 'course_mail_A', 19826, 'Alias', 'Renmenex Kurs', 'Renmenex course'),
    (19824, 'course_mail_A', 19827, 'Subject', 'Ihre Kursanmeldung', 'Your course registration'),
    (19824, 'course_mail_A', 19828, 'Text', '[Particulars], Sie sind zum Kurs angemeldet. Ihre Einstellungen: [CourseSettingsURL]', '[Particulars], you are registered for the course. Your settings: [CourseSettingsURL]'),
    (19829, 'course_next_A', 19830, 'TitleLabel', 'Nächste Lektion', 'Next lesson'),
    (19829, 'course_next_A', 19831, 'IntroLabel', 'Die nächste Lektion kommt mit dem nächsten Versand.', 'The next lesson comes with the next delivery.'),
    (19829, 'course_next_A', 19832, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19500, 'course_common_A', 19501, 'TitleLabel', 'Newsletter-Kurs', 'Newsletter course'),
    (19500, 'course_common_A', 19502, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19503, 'course_common_B', 19504, 'Info1Label', 'Ihr Kurs', 'Your course'),
    (19503, 'course_common_B', 19505, 'Info2Label', 'Ihre Einstellungen', 'Your settings'),
    (19503, 'course_common_B', 19506, 'CourseAddress', 'Adresse', 'Address'),
    (19503, 'course_common_B', 19507, 'CourseAbsence', 'Abwesenheit', 'Absence'),
    (19503, 'course_common_B', 19508, 'CourseSettings', 'Kurseinstellungen', 'Course settings'),
    (19503, 'course_common_B', 19509, 'CourseList', 'Besuchte Kurse', 'Courses attended'),
    (19503, 'course_common_B', 19510, 'CourseForward', 'Weiterempfehlen', 'Forward'),
    (19511, 'course_absence_A', 19512, 'visible', '1', '1'),
    (19511, 'course_absence_A', 19513, 'IntroLabel', 'Ihre Abwesenheit', 'Your absence'),
    (19514, 'course_absence_B', 19515, 'IntroLabel', 'Während Ihrer Abwesenheit erhalten Sie keine Lektionen. Status: ', 'You receive no lessons while you are away. Status: '),
    (19514, 'course_absence_B', 19516, 'FromLabel', 'Von', 'From'),
    (19514, 'course_absence_B', 19517, 'ToLabel', 'Bis', 'To'),
    (19514, 'course_absence_B', 19518, 'MessageLabel', 'Ihre Abwesenheit ist gespeichert.', 'Your absence has been saved.'),
    (19514, 'course_absence_B', 19519, 'SaveButton', 'Speichern', 'Save'),
    (19514, 'course_absence_B', 19520, 'DeleteButton', 'Löschen', 'Delete'),
    (19514, 'course_absence_B', 19521, 'ActivLabel', 'aktiv', 'active'),
    (19514, 'course_absence_B', 19522, 'PassivLabel', 'keine', 'none'),
    (19523, 'course_list_A', 19524, 'visible', '1', '1'),
    (19523, 'course_list_A', 19525, 'IntroLabel', 'Ihre Kurse', 'Your courses'),
    (19526, 'course_list_B', 19527, 'IntroLabel', 'Diese Kurse haben Sie besucht:', 'You have attended these courses:'),
    (19528, 'course_address_A', 19529, 'IntroLabel', 'Ihre Adresse', 'Your address'),
    (19530, 'course_address_B', 19531, 'IntroLabel', 'Hier ändern Sie Ihre Angaben.', 'Change your details here.'),
    (19530, 'course_address_B', 19532, 'MessageLabel', 'Ihre Angaben sind gespeichert.', 'Your details have been saved.'),
    (19530, 'course_address_B', 19533, 'HeaderLabel', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19530, 'course_address_B', 19534, 'SaveButton', 'Speichern', 'Save'),
    (19530, 'course_address_B', 19535, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19840, 'web_login_b_1', 19841, 'InfoLabel', 'Melden Sie sich mit Benutzername und Passwort an.', 'Log in with your user name and password.'),
    (19840, 'web_login_b_1', 19842, 'UserLabel', 'Benutzername', 'User name'),
    (19840, 'web_login_b_1', 19843, 'PasswordLabel', 'Passwort', 'Password'),
    (19840, 'web_login_b_1', 19844, 'LoginButton', 'Anmelden', 'Login'),
    (19840, 'web_login_b_1', 19845, 'SendLinkButton', 'Anmeldedaten vergessen?', 'Forgot your login data?'),
    (19840, 'web_login_b_1', 19846, 'FillMessage', 'Bitte füllen Sie aus:', 'Please fill in:'),
    (19840, 'web_login_b_1', 19847, 'LoginMessage', 'Benutzername oder Passwort ist falsch.', 'The user name or password is wrong.'),
    (19840, 'web_login_b_1', 19848, 'SendMessage', 'Wir haben Ihnen Ihre Anmeldedaten gesandt.', 'We have sent you your login data.'),
    (19850, 'web_login_c_1', 19851, 'TitleLabel', 'Anmeldedaten senden', 'Send login data'),
    (19850, 'web_login_c_1', 19852, 'InfoLabel', 'Geben Sie Benutzername und E-Mail-Adresse ein.', 'Enter your user name and e-mail address.'),
    (19850, 'web_login_c_1', 19853, 'UserLabel', 'Benutzername', 'User name'),
    (19850, 'web_login_c_1', 19854, 'EMailLabel', 'E-Mail', 'E-mail'),
    (19850, 'web_login_c_1', 19855, 'OKButton', 'Senden', 'Send'),
    (19850, 'web_login_c_1', 19856, 'NOKButton', 'Abbrechen', 'Cancel'),
    (19850, 'web_login_c_1', 19857, 'SendMessageLabel', 'Benutzername und E-Mail-Adresse passen nicht zusammen.', 'The user name and e-mail address do not match.'),
    (19860, 'web_login_mail_1', 19861, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19860, 'web_login_mail_1', 19862, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19860, 'web_login_mail_1', 19863, 'Subject', 'Ihre Anmeldedaten', 'Your login data'),
    (19860, 'web_login_mail_1', 19864, 'Text', '[Particulars], Ihr Passwort: [Password]', '[Particulars], your password: [Password]');
-- The user pages' menu and titles (user_info, user_*_A/_B), the post-in forms' page, mails and redirects (user_reg_redirect,
-- user_reg_mail*, user_info_mail_<form>, nl_registration_D_/_E_ of the forms), the logins (user_login_*, web_login_A_1),
-- the profile's other pages and settings, dr.aspx's click_target, the survey contact forms' user_reg_A_1 and the course's
-- forward and settings; rows of containers seeded above add their fields only.
INSERT INTO lbl19 VALUES
    (19203, 'user_info', 19204, 'Info1Label', 'Angemeldet als', 'Signed in as'),
    (19203, 'user_info', 19205, 'Info2Label', 'Ihr Profil', 'Your profile'),
    (19203, 'user_info', 19206, 'UserAddress', 'Adresse', 'Address'),
    (19203, 'user_info', 19207, 'UserCategories', 'Themen', 'Topics'),
    (19203, 'user_info', 19208, 'UserUnsubscribe', 'Abmelden', 'Unsubscribe'),
    (19203, 'user_info', 19209, 'UserDisclaimer', 'Haftungsausschluss', 'Disclaimer'),
    (19203, 'user_info', 19210, 'UserForward', 'Weiterempfehlen', 'Forward'),
    (19800, 'user_address_A', 19211, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19552, 'user_categories_A', 19212, 'TitleLabel', 'Ihre Themen', 'Your topics'),
    (19552, 'user_categories_A', 19213, 'IntroLabel', 'Hier wählen Sie Ihre Themen.', 'Choose your topics here.'),
    (19552, 'user_categories_A', 19214, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19215, 'user_discharge_A', 19216, 'TitleLabel', 'Abmelden', 'Unsubscribe'),
    (19215, 'user_discharge_A', 19217, 'IntroLabel', 'Hier melden Sie sich vom Newsletter ab.', 'Unsubscribe from the newsletter here.'),
    (19215, 'user_discharge_A', 19218, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19219, 'user_disclaimer_A', 19220, 'visible', '1', '1'),
    (19219, 'user_disclaimer_A', 19221, 'TitleLabel', 'Haftungsausschluss', 'Disclaimer'),
    (19219, 'user_disclaimer_A', 19222, 'IntroLabel', 'Hinweise zu unserem Newsletter', 'Notes on our newsletter'),
    (19219, 'user_disclaimer_A', 19223, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19224, 'user_disclaimer_B', 19225, 'Text', 'Für die Inhalte verlinkter Seiten übernehmen wir keine Haftung.', 'We accept no liability for the content of linked pages.'),
    (19226, 'user_forward_A', 19227, 'TitleLabel', 'Weiterempfehlen', 'Forward'),
    (19226, 'user_forward_A', 19228, 'IntroLabel', 'Empfehlen Sie unseren Newsletter weiter.', 'Recommend our newsletter.'),
    (19226, 'user_forward_A', 19229, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19230, 'user_forward_B', 19231, 'RecipientLabel', 'E-Mail des Empfängers', 'Recipients e-mail'),
    (19230, 'user_forward_B', 19232, 'SubjectLabel', 'Betreff', 'Subject'),
    (19230, 'user_forward_B', 19233, 'CommentLabel', 'Kommentar', 'Comment'),
    (19230, 'user_forward_B', 19234, 'MessageLabel', 'Der Newsletter ist weitergeleitet.', 'The newsletter has been forwarded.'),
    (19230, 'user_forward_B', 19235, 'SendButton', 'Senden', 'Send'),
    (19230, 'user_forward_B', 19236, 'HeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19230, 'user_forward_B', 19237, 'SubjectTextBox', 'Ein Newsletter für Sie', 'A newsletter for you'),
    (19230, 'user_forward_B', 19238, 'CommentTextBox', 'Dieser Newsletter könnte Sie interessieren.', 'This newsletter might interest you.'),
    (19239, 'Message_Labelling', 19240, 'Korrekt', 'ist nicht korrekt', 'is not correct'),
    (19241, 'user_reg_redirect', 19242, 'TitleLabel', 'Newsletter-Anmeldung', 'Newsletter registration'),
    (19241, 'user_reg_redirect', 19243, 'IntroLabel', 'Vielen Dank für Ihre Anmeldung.', 'Thank you for registering.'),
    (19241, 'user_reg_redirect', 19244, 'SubmitButton', 'Weiter', 'Continue'),
    (19241, 'user_reg_redirect', 19245, 'URL', 'nlreg.aspx?fi=1&p=2', 'nlreg.aspx?fi=1&p=2'),
    (19246, 'user_reg_mail', 19247, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19246, 'user_reg_mail', 19248, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19246, 'user_reg_mail', 19249, 'Subject', 'Ihre Newsletter-Anmeldung', 'Your newsletter registration'),
    (19246, 'user_reg_mail', 19250, 'Text', '[Particulars], vielen Dank für Ihre Anmeldung zum Newsletter.', '[Particulars], thank you for subscribing to our newsletter.'),
    (19251, 'user_reg_mail_1', 19252, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19251, 'user_reg_mail_1', 19253, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19251, 'user_reg_mail_1', 19254, 'Subject', 'Ihre Newsletter-Anmeldung', 'Your newsletter registration'),
    (19251, 'user_reg_mail_1', 19255, 'Text', '[Particulars], vielen Dank für Ihre Anmeldung zum Newsletter.', '[Particulars], thank you for subscribing to our newsletter.'),
    (19256, 'user_reg_mail1', 19257, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19256, 'user_reg_mail1', 19258, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19256, 'user_reg_mail1', 19259, 'Subject', 'Neue Anmeldung', 'New registration'),
    (19256, 'user_reg_mail1', 19260, 'Text', '[FirstName] [SurName], [Email]', '[FirstName] [SurName], [Email]'),
    (19256, 'user_reg_mail1', 19261, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19256, 'user_reg_mail1', 19262, 'AdditionalText', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19263, 'user_reg_mail2', 19264, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19263, 'user_reg_mail2', 19265, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19263, 'user_reg_mail2', 19266, 'Subject', 'Neue Anmeldung', 'New registration'),
    (19263, 'user_reg_mail2', 19267, 'Text', '[FirstName] [SurName], [Email]', '[FirstName] [SurName], [Email]'),
    (19263, 'user_reg_mail2', 19268, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19263, 'user_reg_mail2', 19269, 'AdditionalText', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19270, 'user_info_mail_1', 19271, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19270, 'user_info_mail_1', 19272, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19270, 'user_info_mail_1', 19273, 'Subject', 'Ihre Angaben', 'Your details'),
    (19270, 'user_info_mail_1', 19274, 'Text', '[Particulars], vielen Dank für Ihre Angaben.', '[Particulars], thank you for your details.'),
    (19270, 'user_info_mail_1', 19275, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19270, 'user_info_mail_1', 19276, 'AdditionalText', 'Neue Angaben über das Formular: ', 'New details through the form: '),
    (19277, 'user_info_mail_2', 19278, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19277, 'user_info_mail_2', 19279, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19277, 'user_info_mail_2', 19280, 'Subject', 'Ihre Angaben', 'Your details'),
    (19277, 'user_info_mail_2', 19281, 'Text', '[Particulars], vielen Dank für Ihre Angaben.', '[Particulars], thank you for your details.'),
    (19277, 'user_info_mail_2', 19282, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19277, 'user_info_mail_2', 19283, 'AdditionalText', 'Neue Angaben über das Formular: ', 'New details through the form: '),
    (19014, 'nl_registration_D_1', 19284, 'RedirectURL', 'nlreg.aspx?fi=1&p=2', 'nlreg.aspx?fi=1&p=2'),
    (19014, 'nl_registration_D_1', 19285, 'PostURL', '', ''),
    (19036, 'nl_registration_D_2', 19286, 'RedirectURL', 'nlreg.aspx?fi=2&p=2', 'nlreg.aspx?fi=2&p=2'),
    (19036, 'nl_registration_D_2', 19287, 'PostURL', '', ''),
    (19017, 'nl_registration_E_1', 19288, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19017, 'nl_registration_E_1', 19289, 'AdditionalText', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19039, 'nl_registration_E_2', 19290, 'AdditionalToEmail', 'newsletter@example.com', 'newsletter@example.com'),
    (19039, 'nl_registration_E_2', 19291, 'AdditionalText', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19292, 'user_login_A', 19293, 'TitleLabel', 'Anmelden', 'Login'),
    (19292, 'user_login_A', 19294, 'IntroLabel', 'Melden Sie sich mit Ihrem Passwort an.', 'Log in with your password.'),
    (19292, 'user_login_A', 19295, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19296, 'user_login_B', 19297, 'InfoLabel', 'Melden Sie sich mit Ihrem Passwort an.', 'Log in with your password.'),
    (19296, 'user_login_B', 19298, 'PasswordLabel', 'Passwort', 'Password'),
    (19296, 'user_login_B', 19299, 'EMailLabel', 'E-Mail', 'E-mail'),
    (19296, 'user_login_B', 19300, 'LoginButton', 'Anmelden', 'Login'),
    (19296, 'user_login_B', 19301, 'FillMessage', 'Bitte füllen Sie aus:', 'Please fill in:'),
    (19296, 'user_login_B', 19302, 'SendMessage', 'Wir haben Ihnen Ihre Anmeldedaten gesandt.', 'We have sent you your login data.'),
    (19296, 'user_login_B', 19303, 'LoginMessage', 'Das Passwort ist falsch.', 'The password is wrong.'),
    (19304, 'user_login_C', 19305, 'TitleLabel', 'Passwort vergessen?', 'Forgot your password?'),
    (19304, 'user_login_C', 19306, 'InfoLabel', 'Wir senden Ihnen Ihre Anmeldedaten per E-Mail.', 'We send you your login data by e-mail.'),
    (19304, 'user_login_C', 19307, 'OKButton', 'Anmeldedaten senden', 'Send login data'),
    (19308, 'user_login_mail', 19309, 'Sender', 'newsletter@example.com', 'newsletter@example.com'),
    (19308, 'user_login_mail', 19310, 'Alias', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19308, 'user_login_mail', 19311, 'Subject', 'Ihre Anmeldedaten', 'Your login data'),
    (19308, 'user_login_mail', 19312, 'Text', '[Particulars], Ihr Passwort: [Password]', '[Particulars], your password: [Password]'),
    (19313, 'web_login_A_1', 19314, 'TitleLabel', 'Anmelden', 'Login'),
    (19313, 'web_login_A_1', 19315, 'IntroLabel', 'Geschützter Bereich', 'Protected area'),
    (19313, 'web_login_A_1', 19316, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19840, 'web_login_b_1', 19317, 'RegistrationLabel', 'Noch keinen Zugang?', 'No access yet?'),
    (19840, 'web_login_b_1', 19318, 'RegistrationLink', 'Registrieren', 'Register'),
    (19840, 'web_login_b_1', 19319, 'RegistrationURL', 'nlreg.aspx?fi=1', 'nlreg.aspx?fi=1'),
    (19320, 'nl_categories_A_1', 19321, 'TitleLabel', 'Ihre Themen', 'Your topics'),
    (19320, 'nl_categories_A_1', 19322, 'TextLabel', 'Wählen Sie die Themen, die Sie interessieren.', 'Choose the topics that interest you.'),
    (19323, 'nl_disclaimer_A_1', 19324, 'TitleLabel', 'Haftungsausschluss', 'Disclaimer'),
    (19325, 'nl_disclaimer_B_1', 19326, 'TextLabel', 'Für die Inhalte verlinkter Seiten übernehmen wir keine Haftung.', 'We accept no liability for the content of linked pages.'),
    (19327, 'nl_categories_A_2', 19328, 'TitleLabel', 'Ihre Themen', 'Your topics'),
    (19327, 'nl_categories_A_2', 19329, 'TextLabel', 'Wählen Sie die Themen, die Sie interessieren.', 'Choose the topics that interest you.'),
    (19330, 'nl_disclaimer_A_2', 19331, 'TitleLabel', 'Haftungsausschluss', 'Disclaimer'),
    (19332, 'nl_disclaimer_B_2', 19333, 'TextLabel', 'Für die Inhalte verlinkter Seiten übernehmen wir keine Haftung.', 'We accept no liability for the content of linked pages.'),
    (19334, 'nl_PasswordForgotten_A_1', 19335, 'TitleLabel', 'Passwort vergessen', 'Forgotten password'),
    (19334, 'nl_PasswordForgotten_A_1', 19336, 'TextLabel', 'Geben Sie Ihre E-Mail-Adresse ein; wir senden Ihnen Ihr Passwort.', 'Enter your e-mail address; we will send you your password.'),
    (19637, 'nl_PasswordForgotten_B_1', 19337, 'AdivceEmailLabel', 'Bitte geben Sie Ihre E-Mail-Adresse ein.', 'Please enter your e-mail address.'),
    (19637, 'nl_PasswordForgotten_B_1', 19338, 'AdviceHeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19339, 'nl_ProfilLink_A_1', 19340, 'TitleLabel', 'Link zum Profil', 'Link to your profile'),
    (19339, 'nl_ProfilLink_A_1', 19341, 'TextLabel', 'Geben Sie Ihre E-Mail-Adresse ein; wir senden Ihnen den Link zu Ihrem Profil.', 'Enter your e-mail address; we will send you the link to your profile.'),
    (19625, 'nl_ProfilLink_B_1', 19342, 'AdivceEmailLabel', 'Bitte geben Sie Ihre E-Mail-Adresse ein.', 'Please enter your e-mail address.'),
    (19625, 'nl_ProfilLink_B_1', 19343, 'AdviceHeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19344, 'nl_ProfilLogin_A_1', 19345, 'TitleLabel', 'Anmelden', 'Login'),
    (19344, 'nl_ProfilLogin_A_1', 19346, 'TextLabel', 'Bitte melden Sie sich mit Ihrem Passwort an.', 'Please log in with your password.'),
    (19347, 'nl_ProfilLogin_B_1', 19348, 'SaveButton', 'Anmelden', 'Login'),
    (19347, 'nl_ProfilLogin_B_1', 19349, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19347, 'nl_ProfilLogin_B_1', 19350, 'AdvicePasswordLabel', 'Bitte geben Sie Ihr Passwort ein.', 'Please enter your password.'),
    (19347, 'nl_ProfilLogin_B_1', 19351, 'AdviceCaptchaLabel', 'Bitte geben Sie den Code ein.', 'Please enter the code.'),
    (19347, 'nl_ProfilLogin_B_1', 19352, 'ActivateCaptcha', '0', '0'),
    (19347, 'nl_ProfilLogin_B_1', 19353, 'AdviceHeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19347, 'nl_ProfilLogin_B_1', 19354, 'AdviceToolTipLabel', 'Pflichtfeld', 'Required'),
    (19355, 'nl_confirmation_a_1', 19356, 'TitleLabel', 'Einverständnis', 'Consent'),
    (19355, 'nl_confirmation_a_1', 19357, 'introduction', 'Vielen Dank für Ihr Einverständnis.', 'Thank you for your consent.'),
    (19355, 'nl_confirmation_a_1', 19358, 'text', 'Wir werten aus, welche Inhalte unserer Newsletter Sie lesen.', 'We evaluate which contents of our newsletters you read.'),
    (19355, 'nl_confirmation_a_1', 19359, 'ErrorLabel', 'Die Bestätigung ist fehlgeschlagen.', 'The confirmation failed.'),
    (19360, 'nl_discharge_D_1', 19361, 'SaveButton', 'Speichern', 'Save'),
    (19360, 'nl_discharge_D_1', 19362, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19360, 'nl_discharge_D_1', 19363, 'InformationLabel', 'Sie sind von diesen Themen abgemeldet:', 'You have been unsubscribed from these topics:'),
    (19364, 'nl_discharge_E_1', 19365, 'TitleLabel', 'Abmeldung', 'Unsubscription'),
    (19364, 'nl_discharge_E_1', 19366, 'IntroLabel', 'Sie sind vom Newsletter abgemeldet.', 'You have been unsubscribed from the newsletter.'),
    (19364, 'nl_discharge_E_1', 19367, 'TextLabel', 'Sie können sich jederzeit wieder anmelden.', 'You can subscribe again at any time.'),
    (19368, 'nl_doi_1', 19369, 'TitleLabel', 'Anmeldung bestätigen', 'Confirm your registration'),
    (19368, 'nl_doi_1', 19370, 'OKTextLabel', 'Vielen Dank, Ihre Anmeldung ist bestätigt.', 'Thank you, your registration is confirmed.'),
    (19368, 'nl_doi_1', 19371, 'NOKTextLabel', 'Der Link ist nicht mehr gültig.', 'The link is no longer valid.'),
    (19368, 'nl_doi_1', 19372, 'profilelinktext', 'Zu Ihrem Profil', 'To your profile'),
    (19373, 'nl_registration_F_1', 19374, 'Recipient', 'newsletter@example.com', 'newsletter@example.com'),
    (19373, 'nl_registration_F_1', 19375, 'TextLabel', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19376, 'nl_registration_optional_1', 19377, 'optionally-fields-activate', 'false', 'false'),
    (19378, 'nl_registration_data_security_protection_1', 19379, 'data-security-protection-activate', 'false', 'false'),
    (19380, 'nl_profile_data_security_protection_1', 19381, 'data-security-protection-activate', 'false', 'false'),
    (19382, 'nl_confirmation_a_2', 19383, 'TitleLabel', 'Einverständnis', 'Consent'),
    (19382, 'nl_confirmation_a_2', 19384, 'introduction', 'Vielen Dank für Ihr Einverständnis.', 'Thank you for your consent.'),
    (19382, 'nl_confirmation_a_2', 19385, 'text', 'Wir werten aus, welche Inhalte unserer Newsletter Sie lesen.', 'We evaluate which contents of our newsletters you read.'),
    (19382, 'nl_confirmation_a_2', 19386, 'ErrorLabel', 'Die Bestätigung ist fehlgeschlagen.', 'The confirmation failed.'),
    (19387, 'nl_discharge_D_2', 19388, 'SaveButton', 'Speichern', 'Save'),
    (19387, 'nl_discharge_D_2', 19389, 'CancelButton', 'Abbrechen', 'Cancel'),
    (19387, 'nl_discharge_D_2', 19390, 'InformationLabel', 'Sie sind von diesen Themen abgemeldet:', 'You have been unsubscribed from these topics:'),
    (19391, 'nl_discharge_E_2', 19392, 'TitleLabel', 'Abmeldung', 'Unsubscription'),
    (19391, 'nl_discharge_E_2', 19393, 'IntroLabel', 'Sie sind vom Newsletter abgemeldet.', 'You have been unsubscribed from the newsletter.'),
    (19391, 'nl_discharge_E_2', 19394, 'TextLabel', 'Sie können sich jederzeit wieder anmelden.', 'You can subscribe again at any time.'),
    (19395, 'nl_doi_2', 19396, 'TitleLabel', 'Anmeldung bestätigen', 'Confirm your registration'),
    (19395, 'nl_doi_2', 19397, 'OKTextLabel', 'Vielen Dank, Ihre Anmeldung ist bestätigt.', 'Thank you, your registration is confirmed.'),
    (19395, 'nl_doi_2', 19398, 'NOKTextLabel', 'Der Link ist nicht mehr gültig.', 'The link is no longer valid.'),
    (19395, 'nl_doi_2', 19399, 'profilelinktext', 'Zu Ihrem Profil', 'To your profile'),
    (19400, 'nl_registration_F_2', 19401, 'Recipient', 'newsletter@example.com', 'newsletter@example.com'),
    (19400, 'nl_registration_F_2', 19402, 'TextLabel', 'Neue Anmeldung über das Formular: ', 'New registration through the form: '),
    (19403, 'nl_registration_optional_2', 19404, 'optionally-fields-activate', 'false', 'false'),
    (19405, 'nl_registration_data_security_protection_2', 19406, 'data-security-protection-activate', 'false', 'false'),
    (19407, 'nl_profile_data_security_protection_2', 19408, 'data-security-protection-activate', 'false', 'false'),
    (19048, 'nl_common_B_1', 19409, 'Disclaimer', 'Haftungsausschluss', 'Disclaimer'),
    (19048, 'nl_common_B_1', 19410, 'DisclaimerVisible', '1', '1'),
    (19048, 'nl_common_B_1', 19411, 'Forward', 'Weiterempfehlen', 'Forward'),
    (19048, 'nl_common_B_1', 19412, 'ForwardVisible', '1', '1'),
    (19048, 'nl_common_B_1', 19413, 'Password', 'Passwort ändern', 'Change password'),
    (19048, 'nl_common_B_1', 19414, 'PasswordVisible', '1', '1'),
    (19084, 'nl_common_B_2', 19415, 'Disclaimer', 'Haftungsausschluss', 'Disclaimer'),
    (19084, 'nl_common_B_2', 19416, 'DisclaimerVisible', '1', '1'),
    (19084, 'nl_common_B_2', 19417, 'Forward', 'Weiterempfehlen', 'Forward'),
    (19084, 'nl_common_B_2', 19418, 'ForwardVisible', '1', '1'),
    (19419, 'click_target', 19420, 'IntroLabel', 'Sie werden weitergeleitet:', 'You are being redirected:'),
    (19421, 'user_reg_A_1', 19422, 'TitleLabel', 'Newsletter-Anmeldung', 'Newsletter registration'),
    (19421, 'user_reg_A_1', 19423, 'IntroLabel', 'Melden Sie sich zu unserem Newsletter an.', 'Subscribe to our newsletter.'),
    (19421, 'user_reg_A_1', 19424, 'FooterLabel', 'Renmenex Newsletter', 'Renmenex newsletter'),
    (19421, 'user_reg_A_1', 19425, 'TextLabel', 'Felder mit * sind Pflichtfelder.', 'Fields marked * are required.'),
    (19421, 'user_reg_A_1', 19426, 'HeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19421, 'user_reg_A_1', 19427, 'SaveButton', 'Anmelden', 'Subscribe'),
    (19428, 'course_forward_A', 19429, 'visible', '1', '1'),
    (19428, 'course_forward_A', 19430, 'IntroLabel', 'Empfehlen Sie den Kurs weiter.', 'Recommend the course.'),
    (19431, 'course_forward_B', 19432, 'IntroLabel', 'Empfehlen Sie die Lektion weiter.', 'Recommend the lesson.'),
    (19431, 'course_forward_B', 19433, 'RecipientLabel', 'E-Mail des Empfängers', 'Recipients e-mail'),
    (19431, 'course_forward_B', 19434, 'SubjectLabel', 'Betreff', 'Subject'),
    (19431, 'course_forward_B', 19435, 'CommentLabel', 'Kommentar', 'Comment'),
    (19431, 'course_forward_B', 19436, 'MessageLabel', 'Die Lektion ist weitergeleitet.', 'The lesson has been forwarded.'),
    (19431, 'course_forward_B', 19437, 'SendButton', 'Senden', 'Send'),
    (19431, 'course_forward_B', 19438, 'HeaderText', 'Bitte prüfen Sie Ihre Eingaben:', 'Please check your entries:'),
    (19431, 'course_forward_B', 19439, 'SubjectTextBox', 'Ein Newsletter-Kurs für Sie', 'A newsletter course for you'),
    (19431, 'course_forward_B', 19440, 'CommentTextBox', 'Dieser Kurs könnte Sie interessieren.', 'This course might interest you.'),
    (19441, 'course_forward_mail_A', 19442, 'SenderLabel', 'kurs@example.com', 'kurs@example.com'),
    (19441, 'course_forward_mail_A', 19443, 'AliasLabel', 'Renmenex Kurs', 'Renmenex course'),
    (19441, 'course_forward_mail_A', 19444, 'BodyLabel', 'Die Lektion: [ForwardURL]', 'The lesson: [ForwardURL]'),
    (19445, 'course_forward_mail_B', 19446, 'SubscribeIntro', 'Dieser Kurs wurde Ihnen empfohlen.', 'This course was recommended to you.'),
    (19445, 'course_forward_mail_B', 19447, 'SubscribeURL', 'cr.aspx?p=1-0-0-19760', 'cr.aspx?p=1-0-0-19760'),
    (19445, 'course_forward_mail_B', 19448, 'SubscribeLabel', 'Zum Kurs anmelden', 'Register for the course'),
    (19445, 'course_forward_mail_B', 19449, 'AttachementLabel', 'Kurs', 'Course'),
    (19445, 'course_forward_mail_B', 19450, 'SendAttachement', '0', '0'),
    (19451, 'course_properties_A', 19452, 'IntroLabel', 'Ihre Kurseinstellungen', 'Your course settings'),
    (19820, 'course_properties_B', 19453, 'MessageLabel', 'Ihre Einstellungen sind gespeichert.', 'Your settings have been saved.'),
    (19820, 'course_properties_B', 19454, 'SaveButton', 'Speichern', 'Save'),
    (19820, 'course_properties_B', 19455, 'DeleteButton', 'Kurs abbestellen', 'Cancel the course'),
    (19456, 'course_properties_C', 19457, 'DischargeTitleLabel', 'Kurs abbestellen', 'Cancel the course'),
    (19456, 'course_properties_C', 19458, 'DischargeQuestionLabel', 'Möchten Sie den Kurs wirklich abbestellen?', 'Do you really want to cancel the course?'),
    (19456, 'course_properties_C', 19459, 'DischargeOKButton', 'Ja, abbestellen', 'Yes, cancel'),
    (19456, 'course_properties_C', 19460, 'DischargeNOKButton', 'Abbrechen', 'Back'),
    (19456, 'course_properties_C', 19461, 'ThanksURL', 'nltnk.aspx?fi=1', 'nltnk.aspx?fi=1');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) SELECT DISTINCT c, cname, 4, cname FROM lbl19 WHERE c NOT IN (SELECT obj_id FROM OBJ)
    UNION ALL SELECT f, fname, 5, fname FROM lbl19;
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position)
    SELECT DISTINCT 2, c, 1, 3, c - 19550 FROM lbl19 WHERE c NOT IN (SELECT child_obj_id FROM OBJ_RELATIONS) UNION ALL SELECT c, f, 1, 3, f - c FROM lbl19;
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value])
    SELECT f * 10, f, 1, 0, 'LongText' FROM lbl19 UNION ALL SELECT f * 10 + 3, f, 1, 3, 'LongText' FROM lbl19;
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT f * 10, de FROM lbl19 UNION ALL SELECT f * 10 + 3, en FROM lbl19;
DROP TABLE lbl19;
-- the password form's field captions (Renmenex.Contact.Labelling)
INSERT OR IGNORE INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES
    ('PasswordOldLabel', 0, 'Bisheriges Passwort'), ('PasswordOldLabel', 3, 'Current password'),
    ('PasswordNewLabel', 0, 'Neues Passwort'), ('PasswordNewLabel', 3, 'New password'),
    ('PasswordControlLabel', 0, 'Neues Passwort bestätigen'), ('PasswordControlLabel', 3, 'Confirm the new password');
-- The profile's address (nl_common_A_<form> formularurl: the link in the profile link and password mails), this machine's
-- public site (start.sh puts the port for @HTTP_PORT@).
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (19870, 'formularurl', 5, 'formularurl'), (19871, 'formularurl', 5, 'formularurl');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (19045, 19870, 1, 3, 3), (19081, 19871, 1, 3, 3);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value])
    SELECT o.id * 10 + l.id, o.id, f.obj_prop_field_id, l.id, 'LongText' FROM OBJ_PROP_FIELD f,
        (SELECT 19870 AS id UNION ALL SELECT 19871) o, (SELECT 0 AS id UNION ALL SELECT 3) l WHERE f.propertyname = 'Value';
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT obj_prop_value_id, 'http://127.0.0.1:@HTTP_PORT@/' FROM OBJ_PROP_VALUE
    WHERE obj_id IN (19870, 19871);
-- The internal registration (nlregInternal.aspx?fi=1) may be opened from this machine; the folders of the archived
-- deliveries and their forwarded copies, in the public site (start.sh puts the run folder for @RUN@).
INSERT INTO NL_FORM_ALLOWED_IPADDRESS (fk_form_id, ip_address) VALUES (1, '127.0.0.1');
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('NLArchivPath', '@RUN@/sites/root/mail/archive/'),
    ('NLAttachementPath', '@RUN@/sites/root/mail/attachement/');
-- A newsletter (mail 19690 in the outbox Postausgang, in German and English, property FormID: its recipients' form 1,
-- Vorlage's PlainTextTemplate) and one delivery of it (19001), whose archived
-- body web/root/mail/archive/19001.html holds (forward nlpro.aspx?p=5&nd=19001, fm.aspx, cp.aspx?ni=19001).
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (67, 'FormID');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (23, 67, 1, 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (19690, 'newsletter', 23, 'Newsletter');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (19900, 19690, 1, 3, 2);
INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (19690, 0), (19690, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (19690, 67, 0, '1'), (19690, 0, 0, 'Newsletter'),
    (19690, 71, 0, '/templates/start.aspx');
INSERT INTO NL_DELIVERY (delivery_id, newsletterdelivery_id, newsletter_id, fk_obj_id, obj_type, fk_language_id, status)
    VALUES (19001, 19001, 19690, 19690, 23, 0, 1);
-- It was made from the outbox Postausgang's template Vorlage (19902; ReferenceTemplateID, which 001's selection criteria
-- list a template's sent newsletters by) and went to Anna (1).
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (389, 'ReferenceTemplateID');
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (19690, 389, 0, '19902');
INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status) VALUES (19001, 1, 1);
-- A survey (19750, class 43; SurveyPage.aspx?si=19750) of two steps: its placeholder container "SurveyPlaceholder"
-- (ContainerType 1) holds the part "schritt1" (template /surveyquestion.ascx), whose list "SurveyQuestionList" has one
-- page with the question 19755 and its answers 19756 "gut" and 19757 "schlecht" (a ticked answer is a CP_SCORE row),
-- and the part "schritt2" (template /surveycontact.ascx: the fields of the survey's FormID 1, its button's caption the
-- field "SaveButton"); SurveyType 0 (044 CUSurvey writes the visitor's ticket through CP_InsertSurveyEntry).
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (313, 'SurveyType');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (43, 313, 1, 1), (43, 67, 1, 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (19750, 'umfrage', 43, 'Umfrage'), (19751, 'SurveyPlaceholder', 4, 'SurveyPlaceholder'), (19752, 'schritt1', 4, 'Schritt 1'),
    (19753, 'SurveyQuestionList', 7, 'Fragen'), (19754, 'seite1', 4, 'Seite 1'), (19755, 'frage1', 44, 'Frage 1'),
    (19756, 'gut', 45, 'gut'), (19757, 'schlecht', 45, 'schlecht'), (19758, 'schritt2', 4, 'Schritt 2'),
    (19759, 'SaveButton', 5, 'SaveButton');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 19750, 1, 3, 61), (19750, 19751, 1, 3, 1), (19751, 19752, 1, 3, 1), (19752, 19753, 1, 3, 1), (19753, 19754, 1, 3, 1),
    (19754, 19755, 1, 3, 1), (19755, 19756, 1, 3, 1), (19755, 19757, 1, 3, 2), (19751, 19758, 1, 3, 2), (19758, 19759, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19750, 313, 0, '0'), (19750, 67, 0, '1'), (19751, 46, 0, '1'), (19752, 14, 0, '/surveyquestion.ascx'),
    (19756, 1, 0, 'gut'), (19756, 0, 0, 'gut'), (19757, 1, 0, 'schlecht'), (19757, 0, 0, 'schlecht'),
    (19758, 14, 0, '/surveycontact.ascx');
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES (197590, 19759, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (197590, 'Absenden');
-- its first step's Back and Forward buttons, captioned by its fields "BackButton" and "ForwardButton" (019 surveyquestion)
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (19763, 'BackButton', 5, 'BackButton'), (19764, 'ForwardButton', 5, 'ForwardButton');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (19752, 19763, 1, 3, 2), (19752, 19764, 1, 3, 3);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (197630, 19763, 1, 0, 'LongText'), (197640, 19764, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (197630, 'Zurück'), (197640, 'Weiter');
-- its title (the contact's survey overview lists the answered surveys by their caption)
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 19750, obj_prop_field_id, l.id, l.t FROM OBJ_PROP_FIELD, (SELECT 0 AS id, 'Umfrage' AS t UNION ALL SELECT 3, 'Survey') l
    WHERE propertyname = 'Caption';
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES (197550, 19755, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (197550, 'Wie gefällt Ihnen der Newsletter?');
-- 013 SurveyAdmins.aspx?page_id=19750: the survey's caption (above) and end URL, and its pages (class 3, which NewObject.aspx
-- offers under a survey), each of which SurveyAdmins shows or hides (property visible).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (68, 'EndURL');
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'visible' WHERE 'visible' NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT CASE propertyname WHEN 'EndURL' THEN 43 ELSE 3 END, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('EndURL', 'visible');
INSERT OR IGNORE INTO CLASS_RELATION (parent_class_id, child_class_id) VALUES (43, 3);
-- The page editor opens the survey in German and English (page.aspx?page_id=19750: its survey options).
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (19750, 0), (19750, 3);
-- A course (19760, class 25, form 1; cr.aspx?p=1-0-0-19760 books it) in the delivery project Versand, in German and
-- English, of two lessons, the mails 19761 and 19762 with Vorlage's PlainTextTemplate
-- (cn.aspx?p=<contact>-<code>-19761 asks for the lesson after 19761; cm.aspx with the same p shows
-- the first).
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (25, 67, 1, 1);
-- its template library (TemplateLibraryID, 309 as 003's PropHelper numbers it), whose templates its "Neue Lektion" offers
-- (013 selectnewsletter.aspx): the outbox's folder Vorlagen (19901)
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (309, 'TemplateLibraryID');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (25, 309, 1, 1);
-- a course's, newsletter's and landing page's public URL (013 Course.aspx; 005 Delivery, Mail, 019's course list, 028's reports)
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'PublicURL' WHERE 'PublicURL' NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT c.id, f.obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD f, (SELECT 3 AS id UNION ALL SELECT 23 UNION ALL SELECT 25) c
    WHERE f.propertyname = 'PublicURL';
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (19760, 'kurs', 25, 'Newsletter-Kurs'), (19761, 'lektion1', 23, 'Lektion 1'), (19762, 'lektion2', 23, 'Lektion 2');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (1360, 19760, 1, 3, 3), (19760, 19761, 1, 3, 1), (19760, 19762, 1, 3, 2);
INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (19760, 0), (19760, 3), (19761, 0), (19761, 3), (19762, 0), (19762, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (19760, 67, 0, '1'), (19760, 309, 0, '19901'),
    (19761, 71, 0, '/templates/start.aspx'), (19762, 71, 0, '/templates/start.aspx'), (19761, 0, 0, 'Lektion 1'),
    (19762, 0, 0, 'Lektion 2');
INSERT INTO NL_COURSE (course_id, fk_interval_id, fk_hour_id, status) VALUES (19760, 1, 1, 3);
-- The first lesson's delivery (19002; its archived body web/root/mail/archive/19002.html, cm.aspx).
INSERT INTO NL_DELIVERY (delivery_id, newsletterdelivery_id, newsletter_id, fk_obj_id, obj_type, fk_language_id, status)
    VALUES (19002, 19002, 19760, 19761, 23, 0, 1);
INSERT INTO NL_COURSE_LESSON (fk_course_id, fk_lesson_id, fk_language_id, fk_delivery_id) VALUES (19760, 19761, 0, 19002);
-- end 019

-- 031 Renmenex.SurveyManagement: the survey editor's codes (settings 1..9 as SurveySettings numbers them, question
-- and answer types, dependency group types, the progress states of filled-in surveys) and a survey "Kundenzufriedenheit"
-- (German 0, English 3) with one page, two questions, two answers (a rating with values 1..3 and a text), a contact
-- question with the address fields, one published version and one finished result (rating 3, a suggestion; the
-- respondent's address in the result's Adr_ columns).
INSERT INTO SURVEY_Code_Setting (SURVEY_Code_Setting_id, Name, DefaultValue) VALUES
 (1, 'FtpServer', ''), (2, 'FtpUser', ''), (3, 'FtpPassword', ''), (4, 'Protocol', 'SMB'), (5, 'FileName', 'survey.html'),
 (6, 'FtpFolder', ''), (7, 'LocalFolder', '~/SurveyOnline'), (8, 'FtpImageFolder', ''), (9, 'LocalImageFolder', '~/SurveyOnline/images');
INSERT INTO SURVEY_Code_QuestionType (SURVEY_Code_QuestionType_id, TemplatePath, Name) VALUES
 (1, 'QuestionSingleChoice.cshtml', 'Single choice'), (2, 'QuestionMultipleChoice.cshtml', 'Multiple choice'), (3, 'QuestionText.cshtml', 'Text');
INSERT INTO SURVEY_Code_AnswerType (SURVEY_Code_AnswerType_id, AnswerTypeName) VALUES (1, 'Option'), (2, 'Text'), (3, 'Rating');
INSERT INTO SURVEY_Code_GroupType (SURVEY_Code_GroupType_id, GroupTypeName) VALUES (1, 'AND'), (2, 'OR');
INSERT INTO SURVEY_Code_SurveyProgressState (SURVEY_Code_SurveyProgressState_id) VALUES (1), (2);
INSERT INTO SURVEY_Code_SurveyProgressState_Lang (fk_SURVEY_Code_SurveyProgressState_id, fk_Language_id, ProgressStateName) VALUES
 (1, 0, 'Begonnen'), (2, 0, 'Abgeschlossen'), (1, 3, 'Started'), (2, 3, 'Finished');
INSERT INTO SURVEY_Base_Survey (SURVEY_Base_Survey_id, TemplatePath, Created_Date, UserID_Created) VALUES (1, '~/Views/SurveyTemplates/Survey.cshtml', '2024-01-10 09:00:00', 1);
INSERT INTO SURVEY_Base_Survey_Lang (fk_SURVEY_Base_Survey_id, fk_Language_id, SurveyName) VALUES (1, 0, 'Kundenzufriedenheit'), (1, 3, 'Customer satisfaction');
INSERT INTO SURVEY_Base_Structure (SURVEY_Base_Structure_id, fk_SURVEY_Base_Survey_id, Position, TemplatePath, ImageFolderPath) VALUES (1, 1, 1, 'Structure.cshtml', '~/SurveyImages/survey1');
INSERT INTO SURVEY_Base_Question (SURVEY_Base_Question_id, fk_SURVEY_Base_Structure_id, fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage) VALUES
 (1, 1, 1, 1, 1), (2, 1, 3, 2, 0);
INSERT INTO SURVEY_Base_Answer (SURVEY_Base_Answer_id, fk_SURVEY_Base_Survey_id, fk_SURVEY_Code_AnswerType_id) VALUES (1, 1, 3), (2, 1, 2);
INSERT INTO SURVEY_Base_QuestionAnswer (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, Position) VALUES (1, 1, 1), (2, 2, 1);
INSERT INTO SURVEY_Base_AnswerValue (SURVEY_Base_AnswerValue_id, fk_SURVEY_Base_Answer_id, Position) VALUES (1, 1, 1), (2, 1, 2), (3, 1, 3);
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Comment, Header, Value) VALUES
 ('S', 1, 0, 'Ihre Meinung', NULL, NULL, NULL), ('S', 1, 3, 'Your opinion', NULL, NULL, NULL),
 ('Q', 1, 0, 'Wie zufrieden sind Sie?', NULL, 'Zufriedenheit', NULL), ('Q', 1, 3, 'How satisfied are you?', NULL, 'Satisfaction', NULL),
 ('Q', 2, 0, 'Was können wir besser machen?', NULL, NULL, NULL), ('Q', 2, 3, 'What can we do better?', NULL, NULL, NULL),
 ('A', 1, 0, 'Bewertung', NULL, NULL, NULL), ('A', 1, 3, 'Rating', NULL, NULL, NULL),
 ('A', 2, 0, 'Ihr Vorschlag', NULL, NULL, NULL), ('A', 2, 3, 'Your suggestion', NULL, NULL, NULL),
 ('V', 1, 0, 'wenig', NULL, NULL, '1'), ('V', 2, 0, 'mittel', NULL, NULL, '2'), ('V', 3, 0, 'sehr', NULL, NULL, '3'),
 ('V', 1, 3, 'little', NULL, NULL, '1'), ('V', 2, 3, 'fairly', NULL, NULL, '2'), ('V', 3, 3, 'very', NULL, NULL, '3');
-- the respondent's address: a contact question (IsContactInfo) with an answer per contact field
INSERT INTO SURVEY_Base_Question (SURVEY_Base_Question_id, fk_SURVEY_Base_Structure_id, fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage, IsContactInfo) VALUES (3, 1, 3, 3, 0, 1);
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name) VALUES ('Q', 3, 0, 'Ihre Angaben'), ('Q', 3, 3, 'About you');
INSERT INTO SURVEY_Base_Answer (SURVEY_Base_Answer_id, fk_SURVEY_Base_Survey_id, fk_SURVEY_Code_AnswerType_id) VALUES (3, 1, 2), (4, 1, 2), (5, 1, 2), (6, 1, 2), (7, 1, 2), (8, 1, 2), (9, 1, 2), (10, 1, 2), (11, 1, 2);
INSERT INTO SURVEY_Base_QuestionAnswer (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, Position) VALUES (3, 3, 1), (3, 4, 2), (3, 5, 3), (3, 6, 4), (3, 7, 5), (3, 8, 6), (3, 9, 7), (3, 10, 8), (3, 11, 9);
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name) VALUES ('A', 3, 0, 'Anrede'), ('A', 4, 0, 'Name'), ('A', 5, 0, 'Vorname'), ('A', 6, 0, 'Firma'),
 ('A', 7, 0, 'Adresse'), ('A', 8, 0, 'PLZ'), ('A', 9, 0, 'Ort'), ('A', 10, 0, 'Telefon'), ('A', 11, 0, 'E-Mail');
INSERT INTO SURVEY_Base_QuestionContactField (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, fk_Language_id, ContactFieldName, IsMandatory, FieldType) VALUES
 (3, 4, 0, 'Lastname', 1, 0), (3, 5, 0, 'Firstname', 0, 0), (3, 11, 0, 'Email', 1, 0);
INSERT INTO SURVEY_Base_SurveyOnline (SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Survey_id, Publication_Date, TemplatePath, UserID_Created) VALUES (1, 1, '2024-02-01 08:00:00', '~/Views/SurveyTemplates/Survey.cshtml', 1);
INSERT INTO SURVEY_Base_SurveyOnline_Lang (fk_SURVEY_Base_SurveyOnline_id, fk_Language_id, SurveyName) VALUES (1, 0, 'Kundenzufriedenheit'), (1, 3, 'Customer satisfaction');
-- what the published version shows, as udsp_SURVEY_GenerateSurveyOnline copies it (here under the ids of the rows copied from)
INSERT INTO SURVEY_Base_StructureOnline (SURVEY_Base_StructureOnline_id, fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Structure_id, Position, TemplatePath, ImageFolderPath)
SELECT SURVEY_Base_Structure_id, 1, SURVEY_Base_Structure_id, Position, TemplatePath, ImageFolderPath FROM SURVEY_Base_Structure WHERE fk_SURVEY_Base_Survey_id = 1;
INSERT INTO SURVEY_Base_QuestionOnline (SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Question_id, fk_SURVEY_Base_StructureOnline_id,
 fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage, IsContactInfo)
SELECT SURVEY_Base_Question_id, 1, SURVEY_Base_Question_id, fk_SURVEY_Base_Structure_id, fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage, IsContactInfo
FROM SURVEY_Base_Question WHERE fk_SURVEY_Base_Structure_id = 1;
INSERT INTO SURVEY_Base_AnswerOnline (SURVEY_Base_AnswerOnline_id, fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Answer_id, fk_SURVEY_Code_AnswerType_id)
SELECT SURVEY_Base_Answer_id, 1, SURVEY_Base_Answer_id, fk_SURVEY_Code_AnswerType_id FROM SURVEY_Base_Answer WHERE fk_SURVEY_Base_Survey_id = 1;
INSERT INTO SURVEY_Base_QuestionAnswerOnline (fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id, Position)
SELECT fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, Position FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id IN (1, 2, 3);
INSERT INTO SURVEY_Base_AnswerValueOnline (SURVEY_Base_AnswerValueOnline_id, fk_SURVEY_Base_AnswerOnline_id, fk_SURVEY_Base_AnswerValue_id, Position)
SELECT SURVEY_Base_AnswerValue_id, fk_SURVEY_Base_Answer_id, SURVEY_Base_AnswerValue_id, Position FROM SURVEY_Base_AnswerValue WHERE fk_SURVEY_Base_Answer_id = 1;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Comment, Header, Value)
SELECT Kind || 'O', fk_id, fk_Language_id, Name, Comment, Header, Value FROM SURVEY_Base_Text_Lang WHERE Kind IN ('S', 'Q', 'A', 'V');
INSERT INTO SURVEY_Base_QuestionContactFieldOnline (fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id, fk_Language_id, ContactFieldName, IsMandatory, FieldType)
SELECT fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, fk_Language_id, ContactFieldName, IsMandatory, FieldType FROM SURVEY_Base_QuestionContactField WHERE fk_SURVEY_Base_Question_id = 3;
INSERT INTO SURVEY_Data_SurveyResultSummary (SURVEY_Data_SurveyResultSummary_id, fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Survey_id, fk_SURVEY_Code_SurveyProgressState_id,
 fk_Language_id, fk_Contact_id, Started_Date, Finished_Date, Adr_Firstname, Adr_Lastname, Adr_Email) VALUES
 (1, 1, 1, 2, 0, NULL, '2024-02-03 10:00:00', '2024-02-03 10:05:00', 'Anna', 'Muster', 'anna@example.com');
INSERT INTO SURVEY_Data_SurveyResult (fk_SURVEY_Data_SurveyResultSummary_id, fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, SurveyValue, Answered_Date) VALUES
 (1, 1, 1, '3', '2024-02-03 10:02:00'), (1, 2, 2, 'Schnellere Lieferung', '2024-02-03 10:04:00');
-- end 031

-- 045 Shop admin (/ContentUpdate/tool/ShopAdmin/): the contact's shop orders tab that 001's address screens offer
-- (SHOP_ContactShopOrders, 025) opens OrdersPerUser.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('SHOP_PathToOrdersPerUser', '~/tool/ShopAdmin/OrdersPerUser.aspx');
-- The lists (ObjectSet, under the web) whose entries CreateNewProductImage and CreateNewProductFile add (settings
-- ShopImageList, ShopFileList): each copies its master container (relation type 2), the image list's with its image
-- "Image", the file list's with its file "File" and the field "productID".
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (4501, 'shopimages', 7, 'Shop-Bilder'), (4502, 'shopimage', 4, 'Shop-Bild'), (4503, 'Image', 6, 'Bild'),
    (4504, 'shopfiles', 7, 'Shop-Dateien'), (4505, 'shopfile', 4, 'Shop-Datei'), (4506, 'File', 9, 'Datei'),
    (4507, 'productID', 5, 'Produkt');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 4501, 1, 3, 45), (4501, 4502, 2, 3, 1), (4502, 4503, 1, 3, 1),
    (2, 4504, 1, 3, 46), (4504, 4505, 2, 3, 1), (4505, 4506, 1, 3, 1), (4505, 4507, 1, 3, 2);
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('ShopImageList', '4501'), ('ShopFileList', '4504');
-- The entries' image and file are uploaded (ArticleAdmin's links open ImageDialog.aspx, fileupload.aspx) into the back
-- end's product files, the public site's /files/product/.
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT o.id, f.obj_prop_field_id, 0, CASE f.propertyname WHEN 'Path' THEN '/files/product/' ELSE '/ContentUpdate/files/product/' END
    FROM OBJ_PROP_FIELD f, (SELECT 4503 AS id UNION ALL SELECT 4506) o WHERE f.propertyname IN ('Path', 'TemplatePath');
-- end 045
-- 017 Renmenex.StatisticUI (Tools/STAT): the condition fields of selection criteria (90 a date, 91 category topics,
-- 1 a plain value), the output file type (SpreadsheetML .xls) and the labels of the statistics screens
-- (STAT_Base_Label, German 0 and English 3). Statistic definitions are the installation's own (none here).
INSERT INTO STAT_Code_ConditionField (STAT_Code_ConditionField_id, ConditionField, TypeName) VALUES
    (1, 'Value', 'text'), (90, 'Date', 'date'), (91, 'CategoryTopicsList', 'Category_CheboxList');
INSERT INTO STAT_Code_OutputFileType (STAT_Code_OutputFileType_Id, fk_language_id, [Text], Active) VALUES
    (1, 0, 'Excel (.xls)', 1), (1, 3, 'Excel (.xls)', 1);
INSERT INTO STAT_Base_Label (Label_Id, Label_ModulKey, Label_Key, Label_Value, fk__CUB_LANGUAGES_ID) VALUES
    (1, 'STAT', 'AdUpdate', 'Aktualisieren', 0), (1, 'STAT', 'AdUpdate', 'Refresh', 3),
    (2, 'STAT', 'Added', 'Erstellt', 0), (2, 'STAT', 'Added', 'Added', 3),
    (3, 'STAT', 'All', 'Alle', 0), (3, 'STAT', 'All', 'All', 3),
    (4, 'STAT', 'AvailableDownload', 'Zum Download bereit', 0), (4, 'STAT', 'AvailableDownload', 'Available for download', 3),
    (5, 'STAT', 'AvailableRights', 'Verfügbare Rechte', 0), (5, 'STAT', 'AvailableRights', 'Available rights', 3),
    (6, 'STAT', 'CheckSucess', 'Die Selektion ist gültig.', 0), (6, 'STAT', 'CheckSucess', 'The selection is valid.', 3),
    (7, 'STAT', 'Close', 'Schliessen', 0), (7, 'STAT', 'Close', 'Close', 3),
    (8, 'STAT', 'CompiledAndCancel', 'Statistik abbrechen', 0), (8, 'STAT', 'CompiledAndCancel', 'Cancel statistic', 3),
    (9, 'STAT', 'Creator', 'Ersteller', 0), (9, 'STAT', 'Creator', 'Creator', 3),
    (10, 'STAT', 'CurrentStatistics', 'Laufende Statistiken', 0), (10, 'STAT', 'CurrentStatistics', 'Running statistics', 3),
    (11, 'STAT', 'DefinedRights', 'Vergebene Rechte', 0), (11, 'STAT', 'DefinedRights', 'Defined rights', 3),
    (12, 'STAT', 'DeleteConfirmMessage', 'Wollen Sie diesen Eintrag wirklich löschen?', 0), (12, 'STAT', 'DeleteConfirmMessage', 'Do you really want to delete this entry?', 3),
    (13, 'STAT', 'DesNote', 'Bemerkung', 0), (13, 'STAT', 'DesNote', 'Note', 3),
    (14, 'STAT', 'FeritgestelltOn', 'Fertiggestellt am', 0), (14, 'STAT', 'FeritgestelltOn', 'Finished at', 3),
    (15, 'STAT', 'Generate', 'Erstellen', 0), (15, 'STAT', 'Generate', 'Generate', 3),
    (16, 'STAT', 'GroupOrUserToAccess', 'Gruppen oder Benutzer mit Zugriff', 0), (16, 'STAT', 'GroupOrUserToAccess', 'Groups or users with access', 3),
    (17, 'STAT', 'ListCurStatistics', 'Liste der laufenden Statistiken', 0), (17, 'STAT', 'ListCurStatistics', 'List of running statistics', 3),
    (18, 'STAT', 'MyOwn', 'Meine', 0), (18, 'STAT', 'MyOwn', 'Mine', 3),
    (19, 'STAT', 'No', 'Nr.', 0), (19, 'STAT', 'No', 'No.', 3),
    (20, 'STAT', 'NoClose', 'Nein, schliessen', 0), (20, 'STAT', 'NoClose', 'No, close', 3),
    (21, 'STAT', 'NoticeTo', 'Benachrichtigen an', 0), (21, 'STAT', 'NoticeTo', 'Notify', 3),
    (22, 'STAT', 'Notification', 'Benachrichtigung', 0), (22, 'STAT', 'Notification', 'Notification', 3),
    (23, 'STAT', 'NotificationBody', 'Die Statistik [Name] ist erstellt.', 0), (23, 'STAT', 'NotificationBody', 'The statistic [Name] is ready.', 3),
    (24, 'STAT', 'NotificationSubject', 'Statistik erstellt', 0), (24, 'STAT', 'NotificationSubject', 'Statistic ready', 3),
    (25, 'STAT', 'OutputFileType', 'Ausgabeformat', 0), (25, 'STAT', 'OutputFileType', 'Output file type', 3),
    (26, 'STAT', 'Pages', 'Seiten', 0), (26, 'STAT', 'Pages', 'Pages', 3),
    (27, 'STAT', 'Reset', 'Zurücksetzen', 0), (27, 'STAT', 'Reset', 'Reset', 3),
    (28, 'STAT', 'Rights', 'Rechte', 0), (28, 'STAT', 'Rights', 'Rights', 3),
    (29, 'STAT', 'RightsOfStat', 'Rechte der Statistik', 0), (29, 'STAT', 'RightsOfStat', 'Rights of the statistic', 3),
    (30, 'STAT', 'SearchStatistics', 'Statistiken suchen', 0), (30, 'STAT', 'SearchStatistics', 'Search statistics', 3),
    (31, 'STAT', 'SelectionGroup', 'Selektionsgruppe', 0), (31, 'STAT', 'SelectionGroup', 'Selection group', 3),
    (32, 'STAT', 'Selections', 'Selektionen', 0), (32, 'STAT', 'Selections', 'Selections', 3),
    (33, 'STAT', 'StartSucess', 'Die Statistik wird erstellt.', 0), (33, 'STAT', 'StartSucess', 'The statistic is being generated.', 3),
    (34, 'STAT', 'StartedAt', 'Gestartet am', 0), (34, 'STAT', 'StartedAt', 'Started at', 3),
    (35, 'STAT', 'StartedBy', 'Gestartet von', 0), (35, 'STAT', 'StartedBy', 'Started by', 3),
    (36, 'STAT', 'StatRunning', 'Die Statistik läuft bereits.', 0), (36, 'STAT', 'StatRunning', 'The statistic is already running.', 3),
    (37, 'STAT', 'Statistics', 'Statistiken', 0), (37, 'STAT', 'Statistics', 'Statistics', 3),
    (38, 'STAT', 'StatisticsDefinition', 'Statistikdefinition', 0), (38, 'STAT', 'StatisticsDefinition', 'Statistic definition', 3),
    (39, 'STAT', 'StatisticsDelete', 'Statistik löschen', 0), (39, 'STAT', 'StatisticsDelete', 'Delete statistic', 3),
    (40, 'STAT', 'StatisticsGroup', 'Statistikgruppe', 0), (40, 'STAT', 'StatisticsGroup', 'Statistic group', 3),
    (41, 'STAT', 'StatisticsName', 'Statistikname', 0), (41, 'STAT', 'StatisticsName', 'Statistic name', 3),
    (42, 'STAT', 'StatisticsNotice', 'Laufende Statistiken können abgebrochen werden.', 0), (42, 'STAT', 'StatisticsNotice', 'Running statistics can be cancelled.', 3),
    (43, 'STAT', 'StatisticsOverview', 'Übersicht', 0), (43, 'STAT', 'StatisticsOverview', 'Overview', 3),
    (44, 'STAT', 'StatisticsProducedHis', 'Erstellte Statistiken', 0), (44, 'STAT', 'StatisticsProducedHis', 'Produced statistics', 3),
    (45, 'STAT', 'StatisticsProperties', 'Eigenschaften', 0), (45, 'STAT', 'StatisticsProperties', 'Properties', 3),
    (46, 'STAT', 'StatisticsSelection', 'Statistik auswählen', 0), (46, 'STAT', 'StatisticsSelection', 'Select a statistic', 3),
    (47, 'STAT', 'StatisticsStart', 'Statistik starten', 0), (47, 'STAT', 'StatisticsStart', 'Start a statistic', 3),
    (48, 'STAT', 'StatisticsTitle', 'Titel', 0), (48, 'STAT', 'StatisticsTitle', 'Title', 3),
    (49, 'STAT', 'UpdateSearch', 'Suche aktualisieren', 0), (49, 'STAT', 'UpdateSearch', 'Update search', 3),
    (50, 'STAT', 'YesClear', 'Ja, löschen', 0), (50, 'STAT', 'YesClear', 'Yes, delete', 3),
    (51, 'STAT', 'Cancel', 'Abbrechen', 0), (51, 'STAT', 'Cancel', 'Cancel', 3),
    (52, 'STAT', 'And', 'und', 0), (52, 'STAT', 'And', 'and', 3),
    (53, 'STAT', 'Or', 'oder', 0), (53, 'STAT', 'Or', 'or', 3),
    (54, 'STAT', 'Apply', 'Übernehmen', 0), (54, 'STAT', 'Apply', 'Apply', 3),
    (55, 'STAT', 'SelectCats', 'Kategorien wählen', 0), (55, 'STAT', 'SelectCats', 'Select categories', 3);
-- end 017
-- 034 Renmenex.Product: the product catalogue that 023's admin edits (German 0, English 3): the top categories
-- 1 product types and 2 brands (035's ProductType_Category_Id and Brand_Category_id) with their children, the
-- accessory category 6, three products (two products, one accessory) in them, two download types, specification types and values, a certificate.
-- The admin's settings: its image and certificate folders (in each the uploaded original and three sizes,
-- "width x height"), the editor size.
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES
    ('PROD_Image_Path_Origin', 'files/product/images/origin'), ('PROD_Image_Path_ProductMnt', 'files/product/images/productmnt'),
    ('PROD_Image_Path_Size1', 'files/product/images/size1'), ('PROD_Image_Path_Size2', 'files/product/images/size2'),
    ('PROD_Image_Size_ProductMnt', '120x90'), ('PROD_Image_Size_Size1', '320x240'), ('PROD_Image_Size_Size2', '640x480'),
    ('PROD_Certificate_Path_Origin', 'files/product/certificates/origin'),
    ('PROD_Certificate_Path_ProductMnt', 'files/product/certificates/productmnt'),
    ('PROD_Certificate_Path_Size1', 'files/product/certificates/size1'),
    ('PROD_Certificate_Path_Size2', 'files/product/certificates/size2'),
    ('PROD_Certificate_Size_ProductMnt', '80x80'), ('PROD_Certificate_Size_Size1', '160x160'), ('PROD_Certificate_Size_Size2', '320x320'),
    ('PROD_wysiwyg_width', '380'), ('PROD_wysiwyg_height', '160');
INSERT INTO PROD_base_Category (PROD_base_Category_id, category_product, category_accessories, category_nr, active) VALUES
    (1, 1, 0, 100, 1), (2, 1, 0, 200, 1), (3, 1, 0, 110, 1), (4, 1, 0, 120, 1), (5, 1, 0, 210, 1), (6, 0, 1, 300, 1);
INSERT INTO PROD_base_Category_Name (fk_PROD_base_Category_id, fk_language_id, categoryName) VALUES
    (1, 0, 'Produkttypen'), (1, 3, 'Product types'), (2, 0, 'Marken'), (2, 3, 'Brands'),
    (3, 0, 'Pumpen'), (3, 3, 'Pumps'), (4, 0, 'Ventile'), (4, 3, 'Valves'), (5, 0, 'Renmenex'), (5, 3, 'Renmenex'),
    (6, 0, 'Dichtungen'), (6, 3, 'Seals');
INSERT INTO PROD_base_Category_Relation (fk_PROD_base_Category_id_parent, fk_PROD_base_Category_id_child, position) VALUES
    (0, 1, 1), (0, 2, 2), (0, 6, 3), (1, 3, 1), (1, 4, 2), (2, 5, 1);
INSERT INTO PROD_base_Product (PROD_base_Product_id, product_nr, weight, product_switch, accessories_switch, active) VALUES
    (1, 'P-100', 12, 1, 0, 1), (2, 'V-200', 3, 1, 0, 1), (3, 'Z-10', 0, 0, 1, 1);
INSERT INTO PROD_base_Product_Name (fk_PROD_base_Product_id, fk_language_id, product_name, description) VALUES
    (1, 0, 'Kreiselpumpe', 'Kreiselpumpe aus Edelstahl'), (1, 3, 'Centrifugal pump', 'Stainless steel centrifugal pump'),
    (2, 0, 'Kugelventil', 'Kugelventil DN 25'), (2, 3, 'Ball valve', 'Ball valve DN 25'),
    (3, 0, 'Dichtungssatz', 'Dichtungen zur Kreiselpumpe'), (3, 3, 'Seal kit', 'Seals for the centrifugal pump');
INSERT INTO PROD_base_Product_Category (fk_PROD_base_Product_id, fk_PROD_base_Category_id, product_accessories_switch) VALUES
    (1, 3, 1), (1, 5, 1), (2, 4, 1), (2, 5, 1), (3, 6, 2);
INSERT INTO PROD_code_Download_Type (PROD_code_Download_Type_id, active) VALUES (1, 1), (2, 1);
INSERT INTO PROD_code_Download_Type_Name (fk_PROD_code_Download_Type_id, fk_language_id, downloadTypeName) VALUES
    (1, 0, 'Datenblatt'), (1, 3, 'Data sheet'), (2, 0, 'Handbuch'), (2, 3, 'Manual');
-- specification types 1 connection (035's Display_Specification_id) and 2 material with their values, a certificate
INSERT INTO PROD_code_Specification_Type (PROD_code_Specification_Type_id, position, active) VALUES (1, 1, 1), (2, 2, 1);
INSERT INTO PROD_code_Specification_Type_Name (fk_PROD_code_Specification_Type_id, fk_language_id, specificationTypeName) VALUES
    (1, 0, 'Anschluss'), (1, 3, 'Connection'), (2, 0, 'Material'), (2, 3, 'Material');
INSERT INTO PROD_code_Specification (PROD_code_Specification_id, fk_PROD_code_Specification_Type_id, active) VALUES (1, 1, 1), (2, 2, 1), (3, 2, 1);
INSERT INTO PROD_code_Specification_Name (fk_PROD_code_Specification_id, fk_language_id, specificationName) VALUES
    (1, 0, 'DN 25'), (1, 3, 'DN 25'), (2, 0, 'Edelstahl'), (2, 3, 'Stainless steel'), (3, 0, 'Messing'), (3, 3, 'Brass');
INSERT INTO PROD_code_Certificate (PROD_code_Certificate_id, position, active) VALUES (1, 1, 1);
INSERT INTO PROD_code_Certificate_Name (fk_PROD_code_Certificate_id, fk_language_id, certificateName, imageName) VALUES
    (1, 0, 'CE-Konformität', 'ce.jpg'), (1, 3, 'CE conformity', 'ce.jpg');
INSERT INTO PROD_base_Product_Specification (fk_PROD_base_Product_id, fk_PROD_code_Specification_id, position) VALUES
    (1, 1, 1), (1, 2, 2), (2, 1, 1), (2, 3, 2);
INSERT INTO PROD_base_Product_Accessories (fk_PROD_base_Product_id, fk_PROD_base_Product_id_Accessories, fk_PROD_base_Category_id, position) VALUES
    (1, 3, 6, 1);
INSERT INTO PROD_base_Product_Certificate (fk_PROD_base_Product_id, fk_PROD_code_Certificate_id, position) VALUES (1, 1, 1);
INSERT INTO PROD_code_ImageLangSetting (PROD_code_ImageLangSetting_id, position) VALUES (1, 1), (2, 2);
INSERT INTO PROD_code_ImageLangSetting_Name (fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageLangSetting_Name) VALUES
    (1, 0, 'Alle Sprachen'), (1, 3, 'All languages'), (2, 0, 'Nur diese Sprache'), (2, 3, 'This language only');
INSERT INTO PROD_base_Article (PROD_base_Article_id, fk_PROD_base_Product_id, article_nr, position) VALUES (1, 1, 'P-100-230', 1);
INSERT INTO PROD_base_Article_Name (fk_PROD_base_Article_id, fk_language_id, article_name, description) VALUES
    (1, 0, 'Kreiselpumpe 230 V', '<p>Mit Netzkabel</p>'), (1, 3, 'Centrifugal pump 230 V', '<p>With mains cable</p>');
-- a data sheet (download type 1) of product 1 (its CU link object is made by the admin's download tab for new
-- downloads), product 1's configuration "Spannung" with two values, its short description
INSERT INTO PROD_base_Download (PROD_base_Download_id, fk_PROD_code_Download_Type_id, file, icon, size) VALUES
    (1, 1, '/files/product/p-100.pdf', 'pdf', 0);
INSERT INTO PROD_base_Download_Name (fk_PROD_base_Download_id, fk_language_id, Name) VALUES
    (1, 0, 'Datenblatt Kreiselpumpe'), (1, 3, 'Data sheet centrifugal pump');
INSERT INTO PROD_base_Product_Download (fk_PROD_base_Product_id, fk_PROD_base_download_id, position) VALUES (1, 1, 1);
INSERT INTO PROD_base_Product_Configuration (PROD_base_Product_Configuration_id, fk_PROD_base_Product_id, position) VALUES (1, 1, 1);
INSERT INTO PROD_base_Product_Configuration_Name (fk_PROD_base_Product_Configuration_id, fk_language_id, Name) VALUES
    (1, 0, 'Spannung'), (1, 3, 'Voltage');
INSERT INTO PROD_base_Product_Configuration_Detail (PROD_base_Product_Configuration_Detail_id, fk_PROD_base_Product_Configuration_id, position) VALUES
    (1, 1, 1), (2, 1, 2);
INSERT INTO PROD_base_Product_Configuration_Detail_Name (fk_PROD_base_Product_Configuration_Detail_id, fk_language_id, ConfigurationDetailValue) VALUES
    (1, 0, '230 V'), (1, 3, '230 V'), (2, 0, '400 V'), (2, 3, '400 V');
UPDATE PROD_base_Product_Name SET ShortDescription = 'Für Wasser bis 90 °C' WHERE fk_PROD_base_Product_id = 1 AND fk_language_id = 0;
UPDATE PROD_base_Product_Name SET ShortDescription = 'For water up to 90 °C' WHERE fk_PROD_base_Product_id = 1 AND fk_language_id = 3;
-- a training (product 4, variant type 1: durations 1 and 2 days, 1-5 or 6-10 participants) with its variants 5 and
-- 6 (a duration each), their prices in the basic price list 1, and its order information
INSERT INTO PROD_code_Specification_Type (PROD_code_Specification_Type_id, position, active) VALUES (27, 27, 1), (28, 28, 1);
INSERT INTO PROD_code_Specification_Type_Name (fk_PROD_code_Specification_Type_id, fk_language_id, specificationTypeName) VALUES
    (27, 0, 'Teilnehmer'), (27, 3, 'Participants'), (28, 0, 'Dauer'), (28, 3, 'Duration');
INSERT INTO PROD_code_Specification (PROD_code_Specification_id, fk_PROD_code_Specification_Type_id, active) VALUES
    (271, 27, 1), (272, 27, 1), (281, 28, 1), (282, 28, 1);
INSERT INTO PROD_code_Specification_Name (fk_PROD_code_Specification_id, fk_language_id, specificationName) VALUES
    (271, 0, '1-5 Personen'), (271, 3, '1-5 persons'), (272, 0, '6-10 Personen'), (272, 3, '6-10 persons'),
    (281, 0, '1 Tag'), (281, 3, '1 day'), (282, 0, '2 Tage'), (282, 3, '2 days');
INSERT INTO PROD_Base_ProductVariant_Specification (fk_PROD_Base_ProductVariant_Type_id, fk_PROD_code_Specification_id, position) VALUES
    (1, 281, 1), (1, 282, 2), (1, 271, 3), (1, 272, 4);
INSERT INTO PROD_base_Product (PROD_base_Product_id, product_nr, product_switch, active, position, fk_PROD_Base_ProductVariant_Type_id,
    fk_PROD_Base_Product_id_MainProduct_byVariant) VALUES (4, 'S-300', 1, 1, 4, 1, 0), (5, 'S-300-1', 1, 1, 1, 1, 4), (6, 'S-300-2', 1, 1, 2, 1, 4);
INSERT INTO PROD_base_Product_Name (fk_PROD_base_Product_id, fk_language_id, product_name) VALUES
    (4, 0, 'Pumpenschulung'), (4, 3, 'Pump training'), (5, 0, 'Pumpenschulung 1 Tag'), (5, 3, 'Pump training 1 day'),
    (6, 0, 'Pumpenschulung 2 Tage'), (6, 3, 'Pump training 2 days');
INSERT INTO PROD_base_Product_Specification (fk_PROD_base_Product_id, fk_PROD_code_Specification_id, position) VALUES
    (5, 281, 1), (5, 271, 2), (6, 282, 1), (6, 271, 2);
INSERT INTO PROD_code_Currency (PROD_code_Currency_id, Currency) VALUES (1, 'CHF'), (2, 'EUR');
INSERT INTO PROD_code_PricePeriod_Name (fk_PROD_code_PricePeriod_id, fk_language_id, PricePeriod) VALUES (1, 0, 'pro Person'), (1, 3, 'per person');
INSERT INTO PROD_code_PriceText_Name (fk_PROD_code_PriceText_id, fk_language_id, PriceText) VALUES
    (1, 0, 'Preis auf Anfrage'), (1, 3, 'Price on request'), (2, 0, 'ab'), (2, 3, 'from');
INSERT INTO PROD_base_Product_PriceDefinition (fk_PROD_base_Product_id, fk_PROD_base_Pricelist_id, fk_PROD_code_Currency_id,
    fk_PROD_code_PricePeriod_id, Price, VAT) VALUES (5, 1, 1, 1, 450, 8.1), (6, 1, 1, 1, 800, 8.1);
INSERT INTO PROD_base_Product_OrderInformation (PROD_base_Product_OrderInformation_id, fk_PROD_base_Product_id, position) VALUES (1, 4, 1);
INSERT INTO PROD_base_Product_OrderInformation_Name (fk_PROD_base_Product_OrderInformation_id, fk_language_id, Name, Description) VALUES
    (1, 0, 'Anmeldung', 'bis 10 Tage vor Kursbeginn'), (1, 3, 'Registration', 'up to 10 days before the course');
-- end 034
-- 027 Renmenex.ProductControls: the public site's product pages (template /templates/products.aspx): "produkte"
-- under the web, whose container "productcategory" shows the categories pumps and valves (filters off), and under
-- it a page per product, each naming its product in a product object (class 71, property Value), which NewObject.aspx
-- offers under a page.
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (71, 1, 1, 1);
INSERT OR IGNORE INTO CLASS_RELATION (parent_class_id, child_class_id) VALUES (3, 71);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (2701, 'produkte', 3, 'Produkte'), (2702, 'productcategory', 4, 'Produktkategorie'),
    (2703, 'showproducttypefilter', 5, 'Filter Produkttyp'), (2704, 'showproductbrandfilter', 5, 'Filter Marke'),
    (2705, 'kreiselpumpe', 3, 'Kreiselpumpe'), (2706, 'product', 71, 'Produkt'),
    (2707, 'kugelventil', 3, 'Kugelventil'), (2708, 'product', 71, 'Produkt');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 2701, 1, 3, 27), (2701, 2702, 1, 3, 1), (2702, 2703, 1, 3, 1), (2702, 2704, 1, 3, 2),
    (2701, 2705, 1, 3, 2), (2705, 2706, 1, 3, 1), (2701, 2707, 1, 3, 3), (2707, 2708, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2701, 14, 0, '/templates/products.aspx'), (2705, 14, 0, '/templates/products.aspx'), (2707, 14, 0, '/templates/products.aspx'),
    (2701, 0, 0, 'Produkte'), (2701, 0, 3, 'Products'), (2705, 0, 0, 'Kreiselpumpe'), (2705, 0, 3, 'Centrifugal pump'),
    (2707, 0, 0, 'Kugelventil'), (2707, 0, 3, 'Ball valve'),
    (2703, 1, 0, '0'), (2704, 1, 0, '0'), (2706, 1, 0, '1'), (2708, 1, 0, '2');
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (2701, 0), (2701, 3), (2705, 0), (2705, 3), (2707, 0), (2707, 3);
INSERT INTO PROD_Base_Object_Category (fk_obj_id, fk_PROD_base_Category_id) VALUES (2702, 3), (2702, 4);
-- the product page of the training (product 4) with its variants
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (2709, 'pumpenschulung', 3, 'Pumpenschulung'), (2710, 'product', 71, 'Produkt');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2701, 2709, 1, 3, 4), (2709, 2710, 1, 3, 1);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (2709, 14, 0, '/templates/products.aspx'), (2709, 0, 0, 'Pumpenschulung'), (2709, 0, 3, 'Pump training'), (2710, 1, 0, '4');
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (2709, 0), (2709, 3);
-- the container's product list (class 74): the page editor lists its products with their positions on the web
INSERT INTO OBJ_PROP_FIELD (propertyname) VALUES ('DisplayList'), ('SortDefinition'), ('AllowPositionSetting');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 74, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('DisplayList', 'SortDefinition', 'AllowPositionSetting');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (2711, 'produktliste', 74, 'Produktliste');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2702, 2711, 1, 3, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT 2711, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname IN ('DisplayList', 'AllowPositionSetting')
    UNION ALL SELECT 2711, 0, 0, 'Produktliste';
-- the container's product category element (class 72): the page editor shows it as the button (its caption) that opens
-- product_categories.aspx for the container under its ButtonReference (1), the tree from its StartingCategoryId (none: the
-- top); the container shows the categories chosen there (PROD_Base_Object_Category above)
INSERT INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (143, 'StartingCategoryId'), (144, 'ButtonReference');
INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (72, 143, 1, 1), (72, 144, 1, 1);
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES (19940, 'kategorien', 72, 'Kategorien');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2702, 19940, 1, 3, 4);
INSERT OR IGNORE INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (19940, 0), (19940, 3);
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (19940, 0, 0, 'Kategorien'), (19940, 0, 3, 'Categories'), (19940, 144, 0, '1');
-- end 027
-- 023 Renmenex.ProductAdmin: the UILabelling texts (German 0, English 3) of the product admin screens.
INSERT INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('PROD_Accessories', 0, 'Zubehör'), ('PROD_Accessories', 3, 'Accessories'),
    ('PROD_AccessoriesProduct', 0, 'Zubehörprodukt'), ('PROD_AccessoriesProduct', 3, 'Accessory product'),
    ('PROD_AccessoriesProductNr', 0, 'Zubehör-Nr.'), ('PROD_AccessoriesProductNr', 3, 'Accessory no.'),
    ('PROD_AccessoriesSwitch', 0, 'Zubehör'), ('PROD_AccessoriesSwitch', 3, 'Accessory'),
    ('PROD_Active', 0, 'Aktiv'), ('PROD_Active', 3, 'Active'),
    ('PROD_AddChild', 0, 'Unterkategorie hinzufügen'), ('PROD_AddChild', 3, 'Add subcategory'),
    ('PROD_Articles', 0, 'Artikel'), ('PROD_Articles', 3, 'Articles'),
    ('PROD_BasicTechnicalData', 0, 'Technische Grunddaten'), ('PROD_BasicTechnicalData', 3, 'Basic technical data'),
    ('PROD_Cancel', 0, 'Abbrechen'), ('PROD_Cancel', 3, 'Cancel'),
    ('PROD_CannotDeleteThisEntry', 0, 'Dieser Eintrag kann nicht gelöscht werden'), ('PROD_CannotDeleteThisEntry', 3, 'This entry cannot be deleted'),
    ('PROD_Caption', 0, 'Bildtext'), ('PROD_Caption', 3, 'Caption'),
    ('PROD_Categories', 0, 'Kategorien'), ('PROD_Categories', 3, 'Categories'),
    ('PROD_Category', 0, 'Kategorie'), ('PROD_Category', 3, 'Category'),
    ('PROD_CategoryAccessories', 0, 'Zubehörkategorie'), ('PROD_CategoryAccessories', 3, 'Accessory category'),
    ('PROD_CategoryName', 0, 'Kategoriename'), ('PROD_CategoryName', 3, 'Category name'),
    ('PROD_CategoryNr', 0, 'Kategorie-Nr.'), ('PROD_CategoryNr', 3, 'Category no.'),
    ('PROD_CategoryProduct', 0, 'Produktkategorie'), ('PROD_CategoryProduct', 3, 'Product category'),
    ('PROD_Certificate', 0, 'Zertifikat'), ('PROD_Certificate', 3, 'Certificate'),
    ('PROD_Certificates', 0, 'Zertifikate'), ('PROD_Certificates', 3, 'Certificates'),
    ('PROD_Choose', 0, 'Wählen'), ('PROD_Choose', 3, 'Choose'),
    ('PROD_ConfirmDeleteEntry', 0, 'Wollen Sie diesen Eintrag wirklich löschen?'), ('PROD_ConfirmDeleteEntry', 3, 'Do you really want to delete this entry?'),
    ('PROD_CorrectVal', 0, 'Bitte einen gültigen Wert eingeben'), ('PROD_CorrectVal', 3, 'Please enter a valid value'),
    ('PROD_Date', 0, 'Datum'), ('PROD_Date', 3, 'Date'),
    ('PROD_Delete', 0, 'Löschen'), ('PROD_Delete', 3, 'Delete'),
    ('PROD_DeleteImageConfirm', 0, 'Wollen Sie dieses Bild wirklich löschen?'), ('PROD_DeleteImageConfirm', 3, 'Do you really want to delete this image?'),
    ('PROD_Description', 0, 'Beschreibung'), ('PROD_Description', 3, 'Description'),
    ('PROD_Document', 0, 'Dokument'), ('PROD_Document', 3, 'Document'),
    ('PROD_Download', 0, 'Download'), ('PROD_Download', 3, 'Download'),
    ('PROD_DownloadTypeName', 0, 'Downloadtyp'), ('PROD_DownloadTypeName', 3, 'Download type'),
    ('PROD_DownloadTypes', 0, 'Downloadtypen'), ('PROD_DownloadTypes', 3, 'Download types'),
    ('PROD_EditImage', 0, 'Bild bearbeiten'), ('PROD_EditImage', 3, 'Edit image'),
    ('PROD_Entry', 0, 'Eintrag'), ('PROD_Entry', 3, 'Entry'),
    ('PROD_EntryExist', 0, 'Ein Eintrag mit diesem Namen existiert bereits'), ('PROD_EntryExist', 3, 'An entry with this name already exists'),
    ('PROD_EntryWasDeleted', 0, 'Der Eintrag wurde gelöscht'), ('PROD_EntryWasDeleted', 3, 'The entry was deleted'),
    ('PROD_FoundEntries', 0, 'Gefundene Einträge'), ('PROD_FoundEntries', 3, 'Entries found'),
    ('PROD_ID', 0, 'ID'), ('PROD_ID', 3, 'ID'),
    ('PROD_Image', 0, 'Bild'), ('PROD_Image', 3, 'Image'),
    ('PROD_ImageCaption', 0, 'Bildtext'), ('PROD_ImageCaption', 3, 'Image caption'),
    ('PROD_ImageName', 0, 'Bildname'), ('PROD_ImageName', 3, 'Image name'),
    ('PROD_ImageUpload', 0, 'Bild hochladen'), ('PROD_ImageUpload', 3, 'Upload image'),
    ('PROD_Images', 0, 'Bilder'), ('PROD_Images', 3, 'Images'),
    ('PROD_Inactive', 0, 'Inaktiv'), ('PROD_Inactive', 3, 'Inactive'),
    ('PROD_LabelOfCertificate', 0, 'Zertifikatsbild'), ('PROD_LabelOfCertificate', 3, 'Certificate image'),
    ('PROD_Language', 0, 'Sprache'), ('PROD_Language', 3, 'Language'),
    ('PROD_NewEntry', 0, 'Neuer Eintrag'), ('PROD_NewEntry', 3, 'New entry'),
    ('PROD_NewName', 0, 'Neuer Name'), ('PROD_NewName', 3, 'New name'),
    ('PROD_NoEntryFound', 0, 'Kein Eintrag gefunden'), ('PROD_NoEntryFound', 3, 'No entry found'),
    ('PROD_OK', 0, 'OK'), ('PROD_OK', 3, 'OK'),
    ('PROD_Overwrite', 0, 'Überschreiben'), ('PROD_Overwrite', 3, 'Overwrite'),
    ('PROD_OverwriteImageConfirm', 0, 'Die Datei existiert bereits. Überschreiben?'), ('PROD_OverwriteImageConfirm', 3, 'The file exists already. Overwrite it?'),
    ('PROD_ParentCategory', 0, 'Oberkategorie'), ('PROD_ParentCategory', 3, 'Parent category'),
    ('PROD_Pos', 0, 'Pos.'), ('PROD_Pos', 3, 'Pos.'),
    ('PROD_Position', 0, 'Position'), ('PROD_Position', 3, 'Position'),
    ('PROD_Product', 0, 'Produkt'), ('PROD_Product', 3, 'Product'),
    ('PROD_ProductDetails', 0, 'Produktdetails'), ('PROD_ProductDetails', 3, 'Product details'),
    ('PROD_ProductID', 0, 'Produkt-ID'), ('PROD_ProductID', 3, 'Product id'),
    ('PROD_ProductManagement', 0, 'Produktverwaltung'), ('PROD_ProductManagement', 3, 'Product management'),
    ('PROD_ProductName', 0, 'Produktname'), ('PROD_ProductName', 3, 'Product name'),
    ('PROD_ProductNr', 0, 'Produkt-Nr.'), ('PROD_ProductNr', 3, 'Product no.'),
    ('PROD_ProductSearch', 0, 'Produktsuche'), ('PROD_ProductSearch', 3, 'Product search'),
    ('PROD_ProductSwitch', 0, 'Produkt'), ('PROD_ProductSwitch', 3, 'Product'),
    ('PROD_Save', 0, 'Speichern'), ('PROD_Save', 3, 'Save'),
    ('PROD_SaveDataError', 0, 'Fehler beim Speichern'), ('PROD_SaveDataError', 3, 'The data could not be saved'),
    ('PROD_SavedSuccessfully', 0, 'wurde gespeichert'), ('PROD_SavedSuccessfully', 3, 'was saved'),
    ('PROD_Select', 0, 'Auswählen'), ('PROD_Select', 3, 'Select'),
    ('PROD_SelectAll', 0, 'Alle auswählen'), ('PROD_SelectAll', 3, 'Select all'),
    ('PROD_ShowImages', 0, 'Bilder anzeigen'), ('PROD_ShowImages', 3, 'Show images'),
    ('PROD_ShowImagesName', 0, 'Bildnamen anzeigen'), ('PROD_ShowImagesName', 3, 'Show image names'),
    ('PROD_Size', 0, 'Grösse'), ('PROD_Size', 3, 'Size'),
    ('PROD_Specification', 0, 'Spezifikation'), ('PROD_Specification', 3, 'Specification'),
    ('PROD_SpecificationTypeName', 0, 'Spezifikationstyp'), ('PROD_SpecificationTypeName', 3, 'Specification type'),
    ('PROD_SpecificationTypes', 0, 'Spezifikationstypen'), ('PROD_SpecificationTypes', 3, 'Specification types'),
    ('PROD_Specifications', 0, 'Spezifikationen'), ('PROD_Specifications', 3, 'Specifications'),
    ('PROD_Status', 0, 'Status'), ('PROD_Status', 3, 'Status'),
    ('PROD_Type', 0, 'Typ'), ('PROD_Type', 3, 'Type'),
    ('PROD_TypeName', 0, 'Typname'), ('PROD_TypeName', 3, 'Type name'),
    ('PROD_Upload', 0, 'Hochladen'), ('PROD_Upload', 3, 'Upload'),
    ('PROD_result{0}', 0, '{0} Einträge gefunden'), ('PROD_result{0}', 3, '{0} entries found'),
    ('PROD_TechnicalDescription', 0, 'Technische Beschreibung'), ('PROD_TechnicalDescription', 3, 'Technical description'),
    ('PROD_Usage', 0, 'Anwendung'), ('PROD_Usage', 3, 'Usage'),
    ('PROD_Advantages', 0, 'Vorteile'), ('PROD_Advantages', 3, 'Advantages'),
    ('PROD_ArticleNr', 0, 'Artikel-Nr.'), ('PROD_ArticleNr', 3, 'Article no.'),
    ('PROD_ArticleName', 0, 'Artikelname'), ('PROD_ArticleName', 3, 'Article name');
-- end 023
-- 048 Renmenex.ContentUpdate.WebServices.SecurePagesLogin (UserAccount.asmx at /PortalAdmin/tool/, 009's login
-- form): the CONT settings (the key that encrypts the passwords, hours an activation or reset link holds, the
-- hosts whose pages may call the service, the pages the answers and mails link to), the password rule of form 1
-- (8 to 19 characters with a digit and a lower-case letter, not one of the last 3, 3 failed logins lock) and the
-- mail texts (object securemail_common, its fields as EmailHelper reads them; [url] is the link).
INSERT INTO CONT_Code_GeneralSettings (Setting_Key, Setting_Value, hide) VALUES
    ('SecurePagesLogin_SharedKey', 'SecurePagesLogin-048', 0), ('SecurePagesLogin_ActivationExpire', '48', 0),
    ('SecurePagesLogin_AllowHost', '127.0.0.1 localhost', 0), ('SecurePagesLogin_DefaultURL', '/', 0),
    ('SecurePagesLogin_ActivateURL', '/login.aspx', 0), ('SecurePagesLogin_ResetPwdURL_1', '/login.aspx', 0),
    ('SecurePagesLogin_LandingPage', '/', 0);
INSERT INTO FORM_Base_PasswordRule (FORM_Base_PasswordRule_id, fk_FORM_Base_FormDefinition_id, Length, MaxLength,
    HistoryCheck, ExpireDays, PasswordAboutToExpired, FailedAllow, Char, Number, SpecialChar, UpperLowerCase)
    VALUES (1, 1, 8, 20, 3, 0, 0, 3, 1, 1, 0, 0);
INSERT INTO FORM_Base_PasswordRule_Lang (fk_FORM_Base_PasswordRule_id, fk_CORE_Code_Language_id, Message, LockMessage, ExpireMessage) VALUES
    (1, 0, 'Das Passwort braucht 8 bis 19 Zeichen, eine Ziffer und einen Kleinbuchstaben.', 'Ihr Zugang ist gesperrt.', 'Ihr Passwort ist abgelaufen.'),
    (1, 3, 'The password needs 8 to 19 characters, a digit and a lower-case letter.', 'Your account is locked.', 'Your password has expired.');
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption) VALUES
    (4801, 'securemail_common', 4, 'Mails Secure Pages'), (4802, 'sender', 5, 'Absender'), (4803, 'senderalias', 5, 'Absendername'),
    (4804, 'subject_activate', 5, 'Betreff Aktivierung'), (4805, 'body_activate', 5, 'Text Aktivierung'),
    (4806, 'subject_reset_pwd', 5, 'Betreff Passwort'), (4807, 'body_reset_pwd', 5, 'Text Passwort');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES
    (2, 4801, 1, 3, 9), (4801, 4802, 1, 3, 1), (4801, 4803, 1, 3, 2), (4801, 4804, 1, 3, 3), (4801, 4805, 1, 3, 4),
    (4801, 4806, 1, 3, 5), (4801, 4807, 1, 3, 6);
INSERT INTO OBJ_PROP_VALUE (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value]) VALUES
    (4801, 4802, 1, 0, 'LongText'), (4802, 4803, 1, 0, 'LongText'), (4803, 4804, 1, 0, 'LongText'),
    (4804, 4805, 1, 0, 'LongText'), (4805, 4806, 1, 0, 'LongText'), (4806, 4807, 1, 0, 'LongText');
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES
    (4801, 'noreply@example.com'), (4802, 'Renmenex'), (4803, 'Ihr Zugang: bitte aktivieren'),
    (4804, 'Bitte aktivieren Sie Ihren Zugang: [url]'), (4805, 'Ihr neues Passwort'),
    (4806, 'Hier setzen Sie Ihr neues Passwort: [url]');
-- end 048
-- 007 Renmenex.MessageHandler.UI: the texts of the sent-mails overview (tool/MessageHandler/UI/MessagesOver.aspx)
-- that 016's UILabelling has not yet (German 0, English 3); a key another part seeds first stays as it is.
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('CUEmailAdmin', 0, 'E-Mail-Verwaltung'), ('CUEmailAdmin', 3, 'E-mail administration'),
    ('CloseButton', 0, 'Schliessen'), ('CloseButton', 3, 'Close'),
    ('CollapseLabel', 0, 'zuklappen'), ('CollapseLabel', 3, 'collapse'),
    ('DateFromLabel', 0, 'Gesendet von'), ('DateFromLabel', 3, 'Sent from'),
    ('DateToLabel', 0, 'bis'), ('DateToLabel', 3, 'to'),
    ('DeleteQuestionMessage', 0, 'Wollen Sie diese E-Mail wirklich löschen?'), ('DeleteQuestionMessage', 3, 'Do you really want to delete this e-mail?'),
    ('DeletedLabel', 0, 'Gelöscht'), ('DeletedLabel', 3, 'Deleted'),
    ('DetailButton', 0, 'Details'), ('DetailButton', 3, 'Details'),
    ('EmailsLabel', 0, 'E-Mails'), ('EmailsLabel', 3, 'E-mails'),
    ('ExpandLabel', 0, 'aufklappen'), ('ExpandLabel', 3, 'expand'),
    ('FromURLLabel', 0, 'Formular-URL'), ('FromURLLabel', 3, 'Form URL'),
    ('IPLabel', 0, 'IP'), ('IPLabel', 3, 'IP'),
    ('MailFromLabel', 0, 'Von'), ('MailFromLabel', 3, 'From'),
    ('MailToLabel', 0, 'An'), ('MailToLabel', 3, 'To'),
    ('ModifiedLabel', 0, 'Geändert'), ('ModifiedLabel', 3, 'Modified'),
    ('OpenLabel', 0, 'Geöffnet'), ('OpenLabel', 3, 'Opened'),
    ('RedirectURLLabel', 0, 'Weiterleitung'), ('RedirectURLLabel', 3, 'Redirect URL'),
    ('RenmenexContactLabel', 0, 'Kontakte'), ('RenmenexContactLabel', 3, 'Contacts'),
    ('SearchCountLabel', 0, 'Gefunden:'), ('SearchCountLabel', 3, 'Found:'),
    ('SenderLabel', 0, 'Absender'), ('SenderLabel', 3, 'Sender'),
    ('SentLabel', 0, 'Gesendet'), ('SentLabel', 3, 'Sent'),
    ('StatusLabel', 0, 'Status'), ('StatusLabel', 3, 'Status'),
    ('SubjectLabel', 0, 'Betreff'), ('SubjectLabel', 3, 'Subject'),
    ('UnreadLabel', 0, 'Ungelesen'), ('UnreadLabel', 3, 'Unread');
-- end 007
-- 014 Renmenex.WebServices.ContactAccess: this installation's database in the list of customer databases (DBID 1:
-- the web service's apiKey "1" records object access here).
INSERT INTO DBList (DBID, DBName, Customer, CUURL) VALUES (1, 'cu', 'Renmenex', '/ContentUpdate/');
-- end 014
-- 018 Renmenex.ContentUpdate.WebServices.Voting (Vote.asmx): the referrer hosts the service answers (VOTE AllowHost:
-- the public site on this machine), and the end of a voting, property DateTo (yyyy-mm-dd) of the ContactVoting object.
INSERT INTO VOTE_Code_GeneralSettings (Setting_Key, Setting_Value, hide) VALUES ('AllowHost', 'localhost,127.0.0.1', 0);
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'DateTo' WHERE 'DateTo' NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 75, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'DateTo';
-- end 018
-- 042 MapSearch (/MapSearch/Default.aspx, the branch addresses): the six branch types, their names as the page's
-- check boxes read them (CU fields MapSearchKat0..5 in the container "mapsearch" under the web, text in LONGTEXT),
-- the page labels (German, as the pages read them with Labelling(0)), a few towns for SendCoordinates.aspx, and the
-- two workflow tasks (MapSearchJSON: Address.BuildJSON into Value1, copied to Value2; MapSearchImport: the Excel
-- files of folder Value1, archived to Value2).
INSERT INTO FILIALE_TYPE (id_filialetype, description) VALUES
    (1, 'Filiale'), (2, 'Agentur'), (3, 'Bancomat'), (4, 'Beratung'), (5, 'Partner'), (6, 'Service');
INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('mapsearch', 4, 'MapSearch');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position)
    SELECT 2, obj_id, 1, 1, 90 FROM OBJ WHERE objname = 'mapsearch' AND obj_class_id = 4;
INSERT INTO OBJ (objname, obj_class_id, caption) VALUES
    ('MapSearchKat0', 5, 'Filiale'), ('MapSearchKat1', 5, 'Agentur'), ('MapSearchKat2', 5, 'Bancomat'),
    ('MapSearchKat3', 5, 'Beratung'), ('MapSearchKat4', 5, 'Partner'), ('MapSearchKat5', 5, 'Service');
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position)
    SELECT c.obj_id, f.obj_id, 1, 1, CAST(substr(f.objname, 13) AS INT) + 1 FROM OBJ c, OBJ f
    WHERE c.objname = 'mapsearch' AND c.obj_class_id = 4 AND f.objname LIKE 'MapSearchKat_' AND f.obj_class_id = 5;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT obj_id, 1, 0, 'LongText' FROM OBJ WHERE objname LIKE 'MapSearchKat_' AND obj_class_id = 5;
INSERT INTO LONGTEXT (obj_prop_value_id, [value])
    SELECT v.obj_prop_value_id, o.caption FROM OBJ o INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id AND v.obj_prop_field_id = 1
    WHERE o.objname LIKE 'MapSearchKat_' AND o.obj_class_id = 5;
INSERT OR IGNORE INTO UILabelling (label_key, fk_language_id, label_value) VALUES
    ('MapSearchTitleLabel', 0, 'Filialen'), ('MapSearchFilialenTypLabel', 0, 'Filialtyp'),
    ('MapSearchAdressdatenLabel', 0, 'Adressdaten'), ('MapSearchIDLabel', 0, 'ID'), ('MapSearchNameLabel', 0, 'Name'),
    ('MapSearchZusatzLabel', 0, 'Zusatz'), ('MapSearchStrasseLabel', 0, 'Strasse'), ('MapSearchPlzLabel', 0, 'PLZ'),
    ('MapSearchOrtLabel', 0, 'Ort'), ('MapSearchTelefonLabel', 0, 'Telefon'), ('MapSearchWebLabel', 0, 'Web'),
    ('MapSearchOeffungsZeitenLabel', 0, 'Öffnungszeiten'), ('MapSearchExternalIDLabel', 0, 'Externe ID'),
    ('MapSearchFilialenTableLabel', 0, 'Filialen'), ('MapSearchSpeichernButton', 0, 'Speichern'),
    ('MapSearchAbbrechenButton', 0, 'Abbrechen'), ('MapSearchUpdateButton', 0, 'Aktualisieren'),
    ('MapSearchBuildXMLButton', 0, 'JSON erstellen'), ('MapSearchExportExcelButton', 0, 'Excel exportieren'),
    ('MapSearchImportExcelButton', 0, 'Excel importieren'), ('MapSearchDownloadXLSHyperLink', 0, 'Excel herunterladen'),
    ('MapSearchDeletEntryButton', 0, 'Eintrag löschen'), ('MapSearchDeletAllButton', 0, 'Adressen löschen'),
    ('MapSearchHeaderID', 0, 'ID'), ('MapSearchHeaderTyp', 0, 'Typ'), ('MapSearchHeaderName', 0, 'Name'),
    ('MapSearchHeaderZusatz', 0, 'Zusatz'), ('MapSearchHeaderPlz', 0, 'PLZ'), ('MapSearchHeaderOrt', 0, 'Ort'),
    ('MapSearchCategoryDeleteLabel', 0, 'Adressen dieser Filialtypen löschen'),
    ('MapSearchConfirmDeleteLabel', 0, 'Sollen die Adressen wirklich gelöscht werden?'),
    ('MapSearchDeleteAllFinalButton', 0, 'Löschen'), ('MapSearchDeleteAllFinalConfirmButton', 0, 'Endgültig löschen');
INSERT INTO FILIALE_ORT_KOORDINATEN (PLZ, Ort, Laengengrad, Breitengrad) VALUES
    (3000, 'Bern', 7.4474, 46.948), (8001, 'Zürich', 8.5417, 47.3769), (4001, 'Basel', 7.5886, 47.5596),
    (1201, 'Genève', 6.1432, 46.2044);
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'MapSearchJSON', 'MapSearch.dll;MapSearch.Script', 'JSON file', 'JSON file live' FROM TASK;
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'MapSearchImport', 'MapSearch.dll;MapSearch.Address', 'Import folder', 'Archive folder' FROM TASK;
-- end 042

-- 028 Renmenex.Reports.UI (the statistics screens, /ContentUpdate/tool/Reports): where showreport.aspx finds the
-- reports (the report server of this machine, its folder) and what it hands them (the database's owner and server).
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES
    ('ReportServer', 'http://localhost/ReportServer'), ('ReportFolder', 'Reports'), ('DBOwner', 'dbo'), ('dbserver', 'localhost');
-- the contact id of the installation's own company, whose staff the activity and offer statistics list (001 seeds it)
INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('CompanyID', '103');
-- end 028

-- 015 Renmenex.ContentUpdate (hotel directory): the workflow tasks, loaded from their assembly as Task.loadProcess
-- takes "file;type": HotelJsonImport (the hotel feeds of the settings object "aloom-di-settings" of the workflow's
-- page into the CU list "verwaltung_objekte_culist") and HotelJsonTransfer (Value1 the list: its JSON data files
-- zipped, uploaded by FTP, then the import service called).
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'HotelJsonImport', 'RenmenexContentUpdate015.dll;Renmenex.ContentUpdate.HotelJsonImport', NULL, NULL FROM TASK;
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'HotelJsonTransfer', 'RenmenexContentUpdate015.dll;Renmenex.ContentUpdate.HotelJsonTransfer', 'List', NULL FROM TASK;
-- The properties they read: a field's check box (wysiwyg 2: checked when Value is its Options), the web's data
-- folders (DataResourceLocalPath in the application, DataResourcePath on the FTP server) and its FTP access.
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES
    (5, 'wysiwyg'), (40, 'Options'), (6, 'TransferProtocol'), (8, 'FTPServer'), (9, 'FTPUser'), (10, 'FTPPassword'), (7, 'FtpEncryptionMode');
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT n FROM (SELECT 'DataResourceLocalPath' AS n UNION ALL SELECT 'DataResourcePath'
        UNION ALL SELECT 'FtpConnectionMode')
    WHERE n NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 5, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('wysiwyg', 'Options')
    UNION ALL SELECT 1, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('DataResourceLocalPath',
        'DataResourcePath', 'TransferProtocol', 'FTPServer', 'FTPUser', 'FTPPassword', 'FtpConnectionMode', 'FtpEncryptionMode');
-- HotelJsonImport: a field of the list's master entry that marks the hotel's id (XmlInReference; XmlInNode names the
-- hotel's property the field takes).
INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (252, 'XmlInReference');
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 5, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'XmlInReference';
-- end 015

-- 026 Renmenex.ContentUpdate: the workflow task ExportExcel (Value1 the stored procedure, Value2 the CU list that
-- gets a new entry with the result as .xls), loaded from its assembly as Task.loadProcess takes "file;type".
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'ExportExcel', 'RenmenexContentUpdate026.dll;Renmenex.ContentUpdate.ExportExcel', 'Procedure', 'List' FROM TASK;
-- end 026

-- 012 Renmenex.ContentUpdate: the workflow task ImportData (Value1 the CU page with the import's settings: the file to
-- download, its folders, the table it goes into, the mails), loaded from its assembly as Task.loadProcess takes "file;type".
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    SELECT MAX(task_id) + 1, 'ImportData', 'RenmenexContentUpdate012.dll;Renmenex.ContentUpdate.ImportData', 'Settings page', NULL FROM TASK;
-- end 012

-- 030 Renmenex.ContentUpdate: the workflow task SchedulerTask (Value1 the page with the weekly timetable, Value2 the
-- workflow step it plans), task id 41 as 005's SchedulerTaskUpdater looks for it.
INSERT INTO TASK (task_id, taskname, processname, param1caption, param2caption)
    VALUES (41, 'SchedulerTask', 'RenmenexContentUpdate030.dll;Renmenex.ContentUpdate.SchedulerTask', 'Timetable page', 'Step');
-- end 030
-- 013 a page's IsInclude (a page that only includes a content list: 005 Utility's detail and child pages), numbered after the others.
INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'IsInclude' WHERE 'IsInclude' NOT IN (SELECT propertyname FROM OBJ_PROP_FIELD);
INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode)
    SELECT 3, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'IsInclude';
