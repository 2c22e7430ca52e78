Public Enum LinkType As Integer
    LogImage = 0
    LandingPageLink = 1
    ProfileLink = 11                        'Link zu Mailingprofil in CI
    UnsubscribeLink = 12                    'Link zu Abmeldung
    MailLink = 13                           'Link zum Mailversand
    RecommendationLink = 14                 'Empfehlungslink
    NLProfileLink = 15                      'Link zu Mailingprofil in CI-Newsletter
    NLCategoryLink = 16                     'Link zu Themenauswahl in Newsletter
    NLUnsubscribeLink = 17                  'Link zu Abmeldung in Newsletter
    NLDisclaimerLink = 18                   'Link zu Datenschutzbedingungen in Newsletter
    NLRecommendationLink = 19               'Link zu Empfehlung in Newsletter
    CourseMailLink = 21
    CourseNextMailLink = 22
    CourseProfileLink = 23
    CourseAbsenceLink = 24
    CourseSettingsLink = 25
    CourseRecommendationLink = 26
    CourseOverviewLink = 27
    NotifyLogImage = 28
    PdfLink = 29
    NotifyMailLink = 30
    ReplacePlaceholder = 99                 'This Value/Object must be replaced with another Link
End Enum
